Imports GarroTix.Strings
Imports System.Math
Imports System.Drawing

Namespace Math.Statistics.Distributions
    ' Logistic distribution class
    Public Class Logistic
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        ''' <summary>
        ''' The scale is kept positive. The constructor and the Scale setter replace any value at or
        ''' below 0 with 1, so divisions by it never see zero.
        ''' </summary>
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            mvarLocation = Location
            ' A bad scale is replaced silently rather than raising an error. New(5, 0) yields
            ' location 5 and scale 1.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' Properties

        ' Location parameter, a measure of center
        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        ' -----------------------------------------------------------------------------
        ' Standard deviation, the scaling factor of the distribution, must be positive.

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                ' The fallback to 1 means reading Scale back after setting 0 or a negative value
                ' returns 1, not the value given.
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' -----------------------------------------------------------------------
        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Logistic"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim FReturn As New StringCollection
                ' The collection holds one empty string, not zero items. A caller counting
                ' alternative names sees 1 here and in the other classes that do the same.
                FReturn.Add("")
                Return FReturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return True
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                ' The width and height are ignored and Nothing is returned. Callers must handle a
                ' null Bitmap.
                Return Nothing
            End Get
        End Property

        ' ------------------------------------------------------------------------
        ' Arifmetic average of this distribution

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' ------------------------------------------------------------------
        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Mod: the most frequent value of the other measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' -----------------------------------------------------
        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Variance = (PI * mvarScale) ^ 2 / 3
            End Get
        End Property

        ' -----------------------------------------------------
        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Return 0
            End Get
        End Property

        ' ----------------------------------------------------------------------
        ' Standardized arithmetic Kurtosis of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                ' This is excess kurtosis, measured so that Normal.Kurtosis is 0. It does not
                ' depend on location or scale, so a constant is enough.
                Return 1.2
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' At X = Location − Scale · ln 3 the logistic CDF 1 / (1 + e^(−(X −
                ' Location)/Scale)) equals 1 / (1 + 3) = 0.25. Example: Location 0, Scale 2 gives
                ' −2.197.
                Quartile1 = mvarLocation - mvarScale * Log(3)
            End Get
        End Property

        ' -------------------------------------------------------------------------------
        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                ' This mirrors Quartile1 about Location. With Location 0 and Scale 2 it gives
                ' +2.197, where the CDF is 0.75.
                Quartile3 = mvarLocation + mvarScale * Log(3)
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -------------------------------------------------------------------------------
        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim C As Double, p As Double
            ' The constructor and the Scale setter never store a value at or below 0, so this
            ' branch is always taken for the instance. NaN comes only from the overload.
            If mvarScale > 0 Then
                C = 1 / mvarScale
                ' Because of Abs, the result depends only on the distance from Location, so
                ' PDF(Location + d) equals PDF(Location − d). Far from the center the terms
                ' overflow. Past about 355 scale units (1 + Exp(p))^2 is infinite and the density
                ' is 0. Past about 709 Exp(p) is infinite as well, and the quotient is NaN.
                p = Abs(X - mvarLocation) / mvarScale
                PDF = C * Exp(p) / (1 + Exp(p)) ^ 2
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, a measure of center, B - STDV

        Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, _
                        ByVal B As Double) As Double
            Dim C As Double, p As Double
            ' The overload reads no instance state. A non-positive B returns NaN instead of
            ' falling back to 1 as the constructor does.
            If B > 0 Then
                C = 1 / B
                p = Abs(X - A) / B
                PDF = C * Exp(p) / (1 + Exp(p)) ^ 2
            Else
                PDF = Double.NaN
            End If
        End Function

        ' --------------------------------------------------------
        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim p As Double
            If mvarScale > 0 Then
                p = (mvarLocation - X) / mvarScale
                CDF = 1 / (1 + Exp(p))
            Else
                CDF = Double.NaN
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, a measure of center, B - STDV

        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, _
                        ByVal B As Double) As Double
            Dim p As Double
            If B > 0 Then
                p = (A - X) / B
                CDF = 1 / (1 + Exp(p))
            Else
                CDF = Double.NaN
            End If
        End Function
    End Class

    ' Log normal distribution class
    Public Class LogNormal
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            mvarLocation = Location
            ' The constructor uses the same fallback to 1 as the Scale setter, so σ is always
            ' positive in the instance formulas.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' -----------------------------------------------------------------------------
        ' Mean, the location parameter of the distribution, can be negative or positive.

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        ' -----------------------------------------------------------------------------
        ' Standard deviation, the scaling factor of the distribution, must be positive.

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Log Normal"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Exponential of the mean and variance of Ln(x)

        Public Overrides ReadOnly Property Mean() As Double
            Get
                ' This is e^(μ + σ²/2) for μ = Location and σ = Scale, the mean and standard
                ' deviation of Ln(X). Example: μ 0, σ 1 gives 1.6487.
                Return Exp(mvarLocation + mvarScale ^ 2 / 2)
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' The exponential of the location parameter
        ' Theoritically (Log median): the location parameter (mean of Ln(x)) of the
        ' corresponding normal distribution (start distribution)

        Public Overrides ReadOnly Property Median() As Double
            Get
                ' Half of the mass lies below e^μ because Ln is monotonic. Example: μ 0 gives 1.
                Return Exp(mvarLocation)
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Log mod, The exponential of (location parameter - variance)
        ' Theoritically: the value with the highest probability density ln(x)

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                ' This is e^(μ − σ²), which always lies below the median for σ > 0. Example: μ 0,
                ' σ 1 gives 0.3679.
                Return Exp(mvarLocation - mvarScale ^ 2)
            End Get
        End Property

        ' ----------------------------------------------------------------------------
        ' Lognormal variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Dim C As Double
                C = Exp(mvarScale ^ 2)
                ' C is e^(σ²), so the variance is e^(2μ + σ²) · (e^(σ²) − 1). Example: μ 0, σ 1
                ' gives e · (e − 1) = 4.670.
                Variance = Exp(2 * mvarLocation + mvarScale ^ 2) * (C - 1)
            End Get
        End Property

        ' Standardized (for a given location and scale) skew of log normal distributions.

        Public Overrides ReadOnly Property Skew() As Double
            Get
                ' The comparison is exact on Double. Only Location 0 with Scale 1 returns the
                ' tabulated value, and every other pair gives NaN, so callers must test for NaN.
                ' The constructor and setter turn a non-positive scale into 1, so New(0, -3) also
                ' lands here. For unit scale the skew is (e + 2) · √(e − 1) = 6.1849.
                If mvarLocation = 0 And mvarScale = 1 Then
                    Return 6.1849
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        ' Standardized (for a given location and scale) kurtosis of log normal distributions.

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                ' This follows the same exact-match rule as Skew. Any pair other than Location 0
                ' and Scale 1 returns NaN. For unit scale the excess kurtosis e^4 + 2e^3 + 3e^2 −
                ' 6 gives 110.94.
                If mvarLocation = 0 And mvarScale = 1 Then
                    Return 110.94
                Else
                    Return Double.NaN
                End If
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' First quartile, in this case

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' This is the normal quartile offset 0.6745 applied on the Ln scale and then
                ' exponentiated. Example: μ 0, σ 1 gives 0.5094, and Quartile3 gives 1.963.
                Quartile1 = Exp(mvarLocation - 0.6745 * mvarScale)
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' In this case, the third quartile

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                Quartile3 = Exp(mvarLocation + 0.6745 * mvarScale)
            End Get
        End Property

        ' ----------------------------------------------------------------------------
        ' Lower Probability Limit: concentration interval
        ' The length of the concentration interval of a log normal variable with given
        ' location and scale parameters and probability content p.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Upper Probability Limit: concentration interval

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -------------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim C As Double, p As Double
            ' X at or below 0 gives NaN, not a zero density, because Log(X) is undefined there.
            ' Callers evaluating a range that starts at 0 must skip NaN.
            If mvarScale > 0 And X > 0 Then
                C = 1 / (X * mvarScale * Sqrt(2 * PI))
                ' p is −½ · ((Ln X − μ)/σ)². Example: μ 0, σ 1, X 1 gives p = 0 and density 1 /
                ' √(2π) = 0.3989.
                p = -0.5 * ((Log(X) - mvarLocation) / mvarScale) ^ 2
                PDF = C * Exp(p)
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - Scale

        Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, _
                        ByVal B As Double) As Double
            Dim C As Double, p As Double
            If B > 0 And X > 0 Then
                C = 1 / (X * B * Sqrt(2 * PI))
                p = -0.5 * ((Log(X) - A) / B) ^ 2
                PDF = C * Exp(p)
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim p As Double
            ' X at or below 0 returns NaN rather than 0.
            If mvarScale > 0 And X > 0 Then
                p = SpecialFunctions.StdNormalCDF((Log(X) - mvarLocation) / mvarScale)
                CDF = p
            Else
                CDF = Double.NaN
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - Scale

        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, _
                        ByVal B As Double) As Double
            Dim p As Double
            If B > 0 And X > 0 Then
                p = SpecialFunctions.StdNormalCDF((Log(X) - A) / B)
                CDF = p
            Else
                CDF = Double.NaN
            End If
        End Function
    End Class

    ' Maxwell distribution class
    Public Class Maxwell
        Inherits DistributionBase

        ' Privates
        Private mvarChi As Chi

        ' Constructor
        Public Sub New(ByVal Scale As Double)
            ' Location 0 and shape 3 are fixed here. The Location and Shape setters discard their
            ' values, so Scale is the only parameter that can change the wrapped Chi.
            mvarChi = New Chi(0, Scale, 3)
        End Sub

        ' -----------------------------------------------------------------------------
        ' Mean, the location parameter of the distribution, can be negative or positive.
        ' Notice that in this implementation of the Maxwell is always fixed at Zero.

        Public Property Location() As Double
            Get
                ' This always returns 0. Assigning a value has no effect and raises no error.
                Return 0
            End Get
            Set(ByVal Value As Double)
            End Set
        End Property

        ' -----------------------------------------------------------------------------
        ' Distribution's scale parameter, must be positive.
        ' In this Maxwell distribution, is the standard deviation.

        Public Property Scale() As Double
            Get
                Return mvarChi.Scale
            End Get
            Set(ByVal Value As Double)
                ' No check is made here. The value goes straight to the wrapped Chi, so any
                ' handling of zero or negative scales is decided there.
                mvarChi.Scale = Value
            End Set
        End Property

        ' -----------------------------------------------------------------------------
        ' Number of the degrees of freedom.
        ' Notice that in this implementation the Shape is always fixed at three.

        Public Property Shape() As Double
            Get
                ' This reads the Chi created with shape 3. The empty setter keeps it at 3.
                Return mvarChi.Shape
            End Get
            Set(ByVal Value As Double)
            End Set
        End Property

        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Maxwell"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' Arithmetic mean

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Return mvarChi.Mean
            End Get
        End Property

        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
                Return mvarChi.Median
            End Get
        End Property

        ' Mod: the most frequent value of his other central measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarChi.Mod
            End Get
        End Property

        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Return mvarChi.Variance
            End Get
        End Property

        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Return mvarChi.Skew
            End Get
        End Property

        ' Standardized arithmetic Kurtosis (peak vs. tails) of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                Return mvarChi.Kurtosis
            End Get
        End Property

        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                Return mvarChi.Quartile1
            End Get
        End Property

        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                Return mvarChi.Quartile3
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
            Return mvarChi.MinCriticalValue(Percents)
        End Function

        ' -------------------------------------------------------------------------------
        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
            Return mvarChi.MaxCriticalValue(Percents)
        End Function

        ' -------------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Return mvarChi.PDF(X)
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, also can be: B - Scale, C - Shape

        Public Overloads Function PDF(ByVal X As Double, _
                        ByVal A As Double) As Double
            ' The A argument is not used. The call always passes location 0, the current Scale and
            ' shape 3.
            Return mvarChi.PDF(X, 0, mvarChi.Scale, 3)
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Return mvarChi.CDF(X)
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, also can be: B - Scale, C - Shape

        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double) As Double
            ' As in the PDF overload, A is ignored and the fixed location 0 and shape 3 are
            ' passed.
            Return mvarChi.CDF(X, 0, mvarChi.Scale, 3)
        End Function
    End Class

    ' Nakagami distribution class
    Public Class Nakagami
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        Private mvarScale As Double
        Private mvarShape As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double, _
                        ByVal Shape As Double)
            mvarLocation = Location
            ' The instance shape is always in (0, 100]. A value at or below 0 becomes 1 and a
            ' value above 100 becomes 100. Examples: New(0, 1, 250) stores 100 and New(0, 1, -2)
            ' stores 1.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
            If Shape > 0 Then
                If Shape <= 100 Then mvarShape = Shape Else mvarShape = 100
            Else : mvarShape = 1
            End If
        End Sub

        ' Properties

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        Public Property Shape() As Double
            Get
                Return mvarShape
            End Get
            Set(ByVal Value As Double)
                ' The setter applies the same clamp as the constructor. This keeps the "Shape <=
                ' 100" tests in PDF and CDF always true for the instance methods.
                If Value > 0 Then
                    If Value <= 100 Then mvarShape = Value Else mvarShape = 100
                Else : mvarShape = 1
                End If
            End Set
        End Property

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Nakagami"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' ------------------------------------------------------------------------
        ' Arifmetic average of this distribution

        Public Overrides ReadOnly Property Mean() As Double
            Get
            End Get
        End Property

        ' ------------------------------------------------------------------
        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Mod: the most frequent value of the other measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
            End Get
        End Property

        ' -----------------------------------------------------
        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
            End Get
        End Property

        ' -----------------------------------------------------
        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
            End Get
        End Property

        ' ----------------------------------------------------------------------
        ' Standardized arithmetic Kurtosis of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
            End Get
        End Property

        ' -------------------------------------------------------------------------------
        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim A As Double, B As Double, C As Double, p As Double
            ' X equal to Location fails this test. The lower end of the support and everything
            ' below it return NaN, not a zero density.
            If mvarScale > 0 And mvarShape > 0 And X > mvarLocation Then
                ' The constructor and setter cap the shape at 100, so this test always passes and
                ' the NaN branch below is not reached through this instance.
                If mvarShape <= 100 Then
                    ' The density is 2 m^m z^(2m−1) e^(−m z²) / (Γ(m) · Scale) with z = (X −
                    ' Location) / Scale. Example: m 1, Location 0, Scale 1, X 1 gives 2 · 1 · e^−1
                    ' / 1 = 0.7358. With m = 100, 2 · 100^100 is already 2e200. For z above about
                    ' 3.5 the next line pushes A past the Double range while Exp(p) underflows to
                    ' 0, and the product is NaN.
                    A = 2 * mvarShape ^ mvarShape
                    A *= ((X - mvarLocation) / mvarScale) ^ (2 * mvarShape - 1)
                    B = mvarScale * SpecialFunctions.Gamma(mvarShape)
                    p = -mvarShape * ((X - mvarLocation) / mvarScale) ^ 2
                    C = A / B
                    PDF = C * Exp(p)
                Else : PDF = Double.NaN
                End If
            Else : PDF = Double.NaN
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - STDV, C - Shape, for a given value of Shape >100 the Gaussian density pdf.

        Public Overloads Function PDF(ByVal X As Double, _
                        ByVal A As Double, ByVal B As Double, ByVal C As Double _
                        ) As Double
            Dim D As Double, E As Double, f As Double, u As Double
            Dim p As Double, Gauss As Normal
            If B > 0 And C > 0 And X > A Then
                If C <= 100 Then
                    D = 2 * C ^ C
                    D *= ((X - A) / B) ^ (2 * C - 1)
                    E = B * SpecialFunctions.Gamma(C)
                    f = -C * ((X - A) / B) ^ 2
                    u = D / E
                    PDF = u * Exp(f)
                Else
                    ' A shape above 100 switches to the Normal density with mean A and standard
                    ' deviation B. Only the overloads can reach this, because the instance shape
                    ' never exceeds 100.
                    Gauss = New Normal(A, B)
                    p = Gauss.PDF(X)
                    Gauss = Nothing
                    PDF = p
                End If
            Else : PDF = Double.NaN
            End If
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            ' X at or below Location gives NaN, not 0, and the same holds in the overload.
            If mvarScale > 0 And mvarShape > 0 And X > mvarLocation Then
                If mvarShape <= 100 Then
                    CDF = SpecialFunctions.GammaIncomplete( _
                                    mvarShape * ((X - mvarLocation) / mvarScale) ^ 2, _
                                mvarShape)
                Else : CDF = Double.NaN
                End If
            Else : CDF = Double.NaN
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - STDV, C - Shape, for a given value of Shape >100 the Gaussian density CDF.

        Public Overloads Function CDF(ByVal X As Double, _
                                    ByVal A As Double, ByVal B As Double, _
                                    ByVal C As Double) As Double
            Dim Gauss As Normal
            Dim p As Double
            If B > 0 And C > 0 And X > A Then
                If C <= 100 Then
                    CDF = SpecialFunctions.GammaIncomplete( _
                                    C * ((X - A) / B) ^ 2, C)
                Else
                    ' For C above 100 the Normal CDF with mean A and standard deviation B replaces
                    ' the incomplete gamma form.
                    Gauss = New Normal(A, B)
                    p = Gauss.CDF(X)
                    Gauss = Nothing
                    CDF = p
                End If
            Else : CDF = Double.NaN
            End If
        End Function
    End Class

    ' Normal, Gauss or Gaussian distribution class
    Public Class Normal
        Inherits DistributionBase

        Private mvarLocation As Double
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            mvarLocation = Location
            ' A non-positive scale becomes 1, as in the setter. This keeps the instance PDF and
            ' CDF guards always true.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' -----------------------------------------------------------------------------
        ' Mean, the location parameter (also f(0) = Mean) of the distribution
        ' and also the maximum of the Probability distribution function, Default is Zero.
        ' The symetric line is in this value and is the translation parameter.

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        ' -----------------------------------------------------------------------------
        ' Standard deviation, the scaling factor of the distribution, must be positive.
        ' Variance = Scale ^ 2. The distance between the mean value and the inflection
        ' point of the curve is Scale. A narrow curve favors values closer to the mode;
        ' a wide curve has thicker tails. The Probabilities density f(x) / Scale.

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' -----------------------------------------------------------------------
        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Normal"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim FAlternativeNames As New StringCollection
                FAlternativeNames.Add("Gauss")
                Return FAlternativeNames
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                IsSimmetric = True
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' --------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' ------------------------------------------------------------------------
        ' Arifmetic average of this distribution

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' ------------------------------------------------------------------
        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Mod: the most frequent value of the other measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' -----------------------------------------------------
        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Return mvarScale ^ 2
            End Get
        End Property

        ' -----------------------------------------------------
        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Return 0
            End Get
        End Property

        ' ----------------------------------------------------------------------
        ' Standardized arithmetic Kurtosis (peak vs. tails) of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                ' This is excess kurtosis. It is the zero point against which the Logistic value
                ' 1.2 and the Semicircular value −1 are measured.
                Return 0
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' 0.6745 is the standard normal point with 75% of the mass below it, so the
                ' quartiles lie Location ∓ 0.6745 · Scale. Example: Location 10, Scale 2 gives
                ' 8.651, and Quartile3 gives 11.349.
                Quartile1 = mvarLocation - 0.6745 * mvarScale
            End Get
        End Property

        ' -------------------------------------------------------------------------------
        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                Quartile3 = mvarLocation + 0.6745 * mvarScale
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -------------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim c As Double, d As Double, p As Double, A As Double
            If mvarScale > 0 Then
                ' The density is e^(−z²/2) / √(2π · Scale²). At X = Location it is 0.3989 / Scale.
                ' For |z| above about 38.6 Exp underflows and the result is exactly 0.
                A = 2 * PI * mvarScale ^ 2
                c = Sqrt(A)
                d = 1 / c
                p = -0.5 * ((X - mvarLocation) / mvarScale) ^ 2
                PDF = d * Exp(p)
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - STDV

        Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, _
                                    ByVal B As Double) As Double
            Dim C As Double, d As Double, p As Double, W As Double
            ' The overload reads no instance state. A non-positive B gives NaN with no fallback to
            ' 1.
            If B > 0 Then
                W = 2 * PI * B ^ 2
                C = Sqrt(W)
                d = 1 / C
                p = -0.5 * ((X - A) / B) ^ 2
                PDF = d * Exp(p)
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim p As Double
            If mvarScale > 0 Then
                ' StdNormalCDF is given the standardized value, so Location and Scale act only
                ' through this step. Example: Location 10, Scale 2, X 12 gives z = 1.
                p = (X - mvarLocation) / mvarScale
                CDF = SpecialFunctions.StdNormalCDF(p)
            Else
                CDF = Double.NaN
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, B - STDV

        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, _
                                    ByVal B As Double) As Double
            Dim p As Double
            If B > 0 Then
                p = (X - A) / B
                CDF = SpecialFunctions.StdNormalCDF(p)
            Else
                CDF = Double.NaN
            End If
        End Function
    End Class

    ' Pareto's distribution
    Public Class Pareto
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            mvarLocation = Location
            ' Only Scale is checked. Location may be zero or negative, but then PDF and CDF always
            ' return NaN, because they require Location > 0.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' Properties

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' -----------------------------------------------------------------------
        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Pareto"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Mean only if the scale factor > 1, else mean is Infinite (whene the scale
        ' factor is < or = 1)

        Public Overrides ReadOnly Property Mean() As Double
            Get
                ' Scale exactly 1 divides by zero, which gives +Infinity for a positive Location.
                ' For Scale between 0 and 1 the expression is negative, so callers that need a
                ' finite mean must check Scale > 1 themselves. Example: Location 1, Scale 3 gives
                ' 1.5.
                Return mvarLocation * mvarScale / (mvarScale - 1)
            End Get
        End Property

        Public Overrides ReadOnly Property Median() As Double
            Get
                ' Solving 1 − (Location / X)^Scale = 0.5 gives Location · 2^(1/Scale). Example:
                ' Location 1, Scale 2 gives 1.4142.
                Return mvarLocation * 2 ^ (1 / mvarScale)
            End Get
        End Property

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' Variance, only if the scale factor > 2, else variance is Infinite

        Public Overrides ReadOnly Property Variance() As Double
            Get
                ' Scale 2 or 1 makes the divisor zero. Example: Location 1, Scale 3 gives 1 · 3 /
                ' (1 · 4) = 0.75.
                Return mvarLocation ^ 2 * mvarScale / _
                                    ((mvarScale - 2) * (mvarScale - 1) ^ 2)
            End Get
        End Property

        ' Standardized skew of Pareto distributions,
        ' for a given location and scale only if the scale factor > 3

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Dim A As Double, B As Double, C As Double
                ' Sqrt of a negative number gives NaN for Scale below 2, and Scale 3 makes B zero.
                ' Example: Scale 4 gives A = 14.142, B = 2 and skew 7.071.
                A = 2 * (mvarScale + 1) * Sqrt(mvarScale - 2)
                B = (mvarScale - 3) * Sqrt(mvarScale)
                C = A / B
                Return C
            End Get
        End Property

        ' Standardized kurtosis of Pareto distributions, for
        ' a given location and scale parameter only if the scale factor > 4

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                Dim A As Double, B As Double, C As Double
                ' B is Scale · (Scale − 3) · (Scale − 4), so it is zero at 3 and at 4. Example:
                ' Scale 5 gives A = 708, B = 10 and kurtosis 70.8.
                A = 6 * (mvarScale ^ 3 + mvarScale ^ 2 - 6 * mvarScale - 2)
                B = mvarScale * (mvarScale ^ 2 - 7 * mvarScale + 12)
                C = A / B
                Return C
            End Get
        End Property


        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' Solving 1 − (Location / X)^Scale = 0.25 gives X = Location · (4/3)^(1/Scale).
                ' Example: Location 1, Scale 1 gives 1.3333.
                Return mvarLocation * (4 / 3) ^ (1 / mvarScale)
            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                ' Solving for CDF 0.75 gives Location · 4^(1/Scale). Location 1, Scale 2 gives 2,
                ' and CDF(2) below returns 0.75 for the same parameters.
                Return mvarLocation * 4 ^ (1 / mvarScale)
            End Get
        End Property

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
        End Function

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
        End Function

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim Y As Double, Z As Double
            ' X below Location returns NaN, not a zero density. Example: Location 1, Scale 2, X 2
            ' gives 2 · 1 / 2^3 = 0.25.
            If mvarScale > 0 And mvarLocation > 0 And mvarLocation <= X Then
                Y = mvarScale * Standard.Power(mvarLocation, mvarScale)
                Z = 1 / Standard.Power(X, mvarScale + 1)
                PDF = Y * Z
            Else
                PDF = Double.NaN
            End If
        End Function

        Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
            Dim C As Double, D As Double, E As Double
            If B > 0 And A > 0 And A <= X Then
                C = B * Standard.Power(A, B)
                D = 1 / Standard.Power(X, B + 1)
                E = C * D
                Return E
            Else
                Return Double.NaN
            End If
        End Function

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim Temp As Double, Args As Double
            If mvarScale > 0 And mvarLocation > 0 And mvarLocation <= X Then
                ' CDF is 0 at X = Location and tends to 1 as X grows. Example: Location 1, Scale
                ' 2, X 2 gives 1 − 0.5² = 0.75.
                Temp = mvarLocation / X
                Args = 1 - Temp ^ mvarScale
                CDF = Args
            Else
                CDF = Double.NaN
            End If
        End Function

        Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
            Dim Temp As Double, Args As Double
            If B > 0 And A > 0 And A <= X Then
                Temp = A / X
                Args = 1 - Temp ^ B
                CDF = Args
            Else
                CDF = Double.NaN
            End If
        End Function
    End Class

    ' Rayleigh's distribution
    Public Class Rayleigh
        Inherits DistributionBase

        ' Privates
        Private mvarChi As Chi

        ' Constructor
        Public Sub New(ByVal Scale As Double)
            ' This is the same wrapping as Maxwell but with shape 2. Every measure and probability
            ' below delegates to this Chi.
            mvarChi = New Chi(0, Scale, 2)
        End Sub

        ' Properties

        Public Property Location() As Double
            Get
                ' This always returns 0, and the setter discards any assigned value.
                Return 0
            End Get
            Set(ByVal Value As Double)
            End Set
        End Property

        Public Property Scale() As Double
            Get
                Return mvarChi.Scale
            End Get
            Set(ByVal Value As Double)
                mvarChi.Scale = Value
            End Set
        End Property

        ' Number of the degrees of freedom.
        ' Notice that in this implementation the Shape is always fixed at two.

        Public Property Shape() As Double
            Get
                ' The shape is the 2 given to Chi in the constructor, and the empty setter keeps
                ' it there.
                Return mvarChi.Shape
            End Get
            Set(ByVal Value As Double)
            End Set
        End Property

        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Rayleigh"
            End Get
        End Property

        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' Arithmetic mean

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Return mvarChi.Mean
            End Get
        End Property

        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
                Return mvarChi.Median
            End Get
        End Property

        ' Mod: the most frequent value of his other central measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarChi.Mod
            End Get
        End Property

        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Return mvarChi.Variance
            End Get
        End Property

        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Return mvarChi.Skew
            End Get
        End Property

        ' Standardized arithmetic Kurtosis (peak vs. tails) of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                Return mvarChi.Kurtosis
            End Get
        End Property

        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                Return mvarChi.Quartile1
            End Get
        End Property

        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                Return mvarChi.Quartile3
            End Get
        End Property

        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
            Return mvarChi.MinCriticalValue(Percents)
        End Function

        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
            Return mvarChi.MaxCriticalValue(Percents)
        End Function

        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Return mvarChi.PDF(X)
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, also can be: B - Scale, C - Shape

        Public Overloads Function PDF(ByVal X As Double, _
                                    ByVal A As Double) As Double
            ' The A argument is not used. Location 0, the current Scale and shape 2 are passed
            ' instead.
            Return mvarChi.PDF(X, 0, mvarChi.Scale, 2)
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Return mvarChi.CDF(X)
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, also can be: B - Scale, C - Shape

        Public Overloads Function CDF(ByVal X As Double, _
                                    ByVal A As Double) As Double
            ' A is ignored here as well, and location 0 with shape 2 is always used.
            Return mvarChi.CDF(X, 0, mvarChi.Scale, 2)
        End Function
    End Class

    ' Reciprocal distribution class
    Public Class Reciprocal
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            ' Each bound falls back to 1 on its own when it is not positive, so New(0, 0) gives
            ' Location = Scale = 1. Nothing orders the two values. With Location equal to Scale,
            ' Log(Location / Scale) is 0 and Mean, Variance and CDF divide by zero. With Location
            ' above Scale, no X passes the range check in PDF and CDF.
            If Location > 0 Then mvarLocation = Location Else mvarLocation = 1
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' Properties

        ' Location parameter

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                ' This setter uses the same fallback to 1 as the constructor and does not compare
                ' the new value against Scale.
                If Value > 0 Then mvarLocation = Value Else mvarLocation = 1
            End Set
        End Property

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Reciprocal"
            End Get
        End Property

        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return False
            End Get
        End Property

        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' It is defined as (Max-Min) / ln(Max/Min)

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Dim Z As Double
                ' Z is negative while Location is below Scale, and so is the numerator. The
                ' quotient equals (Scale − Location) / ln(Scale / Location). Example: Location 1,
                ' Scale e gives 1.718.
                Z = Log(mvarLocation / mvarScale)
                Return (mvarLocation - mvarScale) / Z
            End Get
        End Property

        ' Geometric Mean

        Public Overrides ReadOnly Property Median() As Double
            Get
                ' The median is the geometric mean of the two bounds. Example: Location 1, Scale 4
                ' gives 2, and CDF(2) gives ln 2 / ln 4 = 0.5.
                Return Sqrt(mvarLocation * mvarScale)
            End Get
        End Property

        ' The most frequen value of his other measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                ' The density 1 / (X · ln(Scale / Location)) falls as X grows, so the lower bound
                ' is the most likely value.
                Return mvarLocation
            End Get
        End Property

        ' Arithmetic variance

        Public Overrides ReadOnly Property Variance() As Double
            Get
                Dim Z As Double
                Z = Log(mvarLocation / mvarScale)
                ' Example: Location 1, Scale e gives Z = −1, and (1 · (−3) + e · 1) · (1 − e) / 2
                ' = 0.2420. This matches (e² − 1)/2 − (e − 1)².
                Variance = (mvarLocation * (Z - 2) + mvarScale * (Z + 2)) * _
                                    (mvarLocation - mvarScale) / (2 * Z ^ 2)
            End Get
        End Property

        ' Standardized arithmetic skew (symmetry) of distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Dim Z As Double
                Z = Log(mvarLocation / mvarScale)
            End Get
        End Property

        ' Standardized arithmetic Kurtosis (peak vs. tails) of distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                Dim Z As Double
                Z = Log(mvarLocation / mvarScale)
            End Get
        End Property

        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' Solving ln(X / Location) / ln(Scale / Location) = 0.25 gives Location^(3/4) ·
                ' Scale^(1/4). Example: Location 1, Scale 16 gives 2.
                Quartile1 = (mvarLocation ^ 3 * mvarScale) ^ 0.25
            End Get
        End Property

        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                ' This is the 0.75 point. With Location 1 and Scale 16 it gives 8, while Median
                ' gives 4.
                Quartile3 = (mvarLocation * mvarScale ^ 3) ^ 0.25
            End Get
        End Property

        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim Z As Double
            ' Location is the lower end and Scale the upper end of the support. Outside [Location,
            ' Scale] the result is Double.MinValue, the most negative Double. That is neither NaN,
            ' as in the other classes, nor 0, so callers must test for it before summing or
            ' plotting. Example: Location 1, Scale e, X 2 gives 1 / (ln(e) · 2) = 0.5.
            If mvarLocation > 0 And mvarScale > 0 And X >= mvarLocation And X <= mvarScale Then
                Z = Log(mvarScale / mvarLocation) * X
                PDF = 1 / Z
            Else
                PDF = Double.MinValue
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter > 0 , B - Scale

        Public Overloads Function PDF(ByVal X As Double, _
                        ByVal A As Double, ByVal B As Double) As Double
            Dim Z As Double
            ' This overload has the same bounds rule as the instance method. An X outside [A, B]
            ' or a non-positive A or B returns Double.MinValue, not NaN.
            If A > 0 And B > 0 And X >= A And X <= B Then
                Z = Log(B / A) * X
                PDF = 1 / Z
            Else
                PDF = Double.MinValue
            End If
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim Z As Double
            If mvarLocation > 0 And mvarScale > 0 And X >= mvarLocation And X <= mvarScale Then
                ' ln(Location / X) / ln(Location / Scale) equals ln(X / Location) / ln(Scale /
                ' Location). It is 0 at X = Location and 1 at X = Scale. Example: Location 1,
                ' Scale 16, X 4 gives 0.5.
                Z = Log(mvarLocation / mvarScale)
                CDF = Log(mvarLocation / X) / Z
            Else
                ' Out-of-range X returns 0 below Location and 1 above Scale.
                If X < mvarLocation Then CDF = 0 Else CDF = 1
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter > 0 , B - Scale

        Public Overloads Function CDF(ByVal X As Double, _
                        ByVal A As Double, ByVal B As Double) As Double
            Dim Z As Double
            If A > 0 And B > 0 And X >= A And X <= B Then
                Z = Log(A / B)
                CDF = Log(A / X) / Z
            ElseIf A > 0 And B > 0 Then
                If X < A Then CDF = 0 Else CDF = 1
            Else
                CDF = Double.MinValue
            End If
        End Function
    End Class

    ' Semicircular distribution class
    Public Class Semicircular
        Inherits DistributionBase

        ' Privates
        Private mvarLocation As Double
        Private mvarScale As Double

        ' Constructor
        Public Sub New(ByVal Location As Double, ByVal Scale As Double)
            mvarLocation = Location
            ' A non-positive radius becomes 1, so the instance PDF and CDF always take their inner
            ' branch.
            If Scale > 0 Then mvarScale = Scale Else mvarScale = 1
        End Sub

        ' Location Parameter

        Public Property Location() As Double
            Get
                Return mvarLocation
            End Get
            Set(ByVal Value As Double)
                mvarLocation = Value
            End Set
        End Property

        ' Scale Parameter

        Public Property Scale() As Double
            Get
                Return mvarScale
            End Get
            Set(ByVal Value As Double)
                If Value > 0 Then mvarScale = Value Else mvarScale = 1
            End Set
        End Property

        ' Name of this distribution.

        Public Overrides ReadOnly Property Name() As String
            Get
                Return "Semicircular"
            End Get
        End Property

        ' -----------------------------------------------------------------------
        ' Array of alternative names for this distribution.

        Public Overrides ReadOnly Property AlternativeNames() As StringCollection
            Get
                Dim Freturn As New StringCollection
                Freturn.Add("")
                Return Freturn
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is simmetric. Simmetric distribution has the
        ' same mean, median and mod. The Quartile1 and Quartile3 also symmetric relative
        ' to the median.

        Public Overrides ReadOnly Property IsSimmetric() As Boolean
            Get
                Return True
            End Get
        End Property

        ' -----------------------------------------------------------------------------
        ' Indicates if the distribution is continous. If not, is discrete.

        Public Overrides ReadOnly Property IsContinous() As Boolean
            Get
                Return True
            End Get
        End Property

        ' ---------------------------------------------------------------------------
        ' Picture of this distribution.
        ' By default, width = 128 pixels, height = 72 pixels.

        Public Overrides ReadOnly Property Picture( _
                        Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72 _
                        ) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        ' Arithmetic mean

        Public Overrides ReadOnly Property Mean() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' Median: the middle of the sorted distribution

        Public Overrides ReadOnly Property Median() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' Mod is that value that best represents his other central measures

        Public Overrides ReadOnly Property [Mod]() As Double
            Get
                Return mvarLocation
            End Get
        End Property

        ' Variance: arithmetic mean of each value squared minus the mean of the value

        Public Overrides ReadOnly Property Variance() As Double
            Get
                ' Scale is the radius, and the variance is radius² / 4. Example: Scale 2 gives 1.
                Return mvarScale ^ 2 / 4
            End Get
        End Property

        ' Skew is a measure of symmetry and = 0 in this distribution

        Public Overrides ReadOnly Property Skew() As Double
            Get
                Return 0
            End Get
        End Property

        ' Curtosis,degree of "peakedness" of a distribution

        Public Overrides ReadOnly Property Kurtosis() As Double
            Get
                ' This is excess kurtosis on the same zero point as Normal.Kurtosis, and it does
                ' not depend on Location or Scale.
                Return -1
            End Get
        End Property

        ' ------------------------------------------------------------------------------
        ' First Quartile: the median of the lower half of a sorted distribution

        Public Overrides ReadOnly Property Quartile1() As Double
            Get
                ' 0.404 · Scale is the offset at which the semicircle holds a quarter of its area
                ' on each side. Example: Location 0, Scale 1 gives −0.404, and Quartile3 gives
                ' 0.404.
                Quartile1 = Location - 0.404 * mvarScale
            End Get
        End Property

        ' -------------------------------------------------------------------------------
        ' Third Quartile: the median of the upper half of a sorted distribution

        Public Overrides ReadOnly Property Quartile3() As Double
            Get
                Quartile3 = Location + 0.404 * mvarScale
            End Get
        End Property

        ' Calculate the specified critical value for Lower Probability Limit
        ' where prob(h<=c1) = Percents. Return C1.

        Public Overrides Function MinCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' Calculate the specified critical value for Upper Probability Limit
        ' where prob(h>=c2) = Percents. Return C2.

        Public Overrides Function MaxCriticalValue(ByVal Percents As Double) _
                        As Double
        End Function

        ' -----------------------------------------------------------------------------
        ' Probability density function p(x), local Density: probability density that
        ' a continuous distribution is equal to a certain value, Derivative of the
        ' distribution function CDF.

        Public Overrides Function PDF(ByVal X As Double) As Double
            Dim C As Double, p As Double
            If mvarScale > 0 Then
                ' Outside Location ± Scale the result is NaN, not 0. At either end it is exactly
                ' 0.
                If X >= mvarLocation - mvarScale And _
                                X <= mvarLocation + mvarScale Then
                    ' For |z| at most 1, p lies in [0, 1], so Sqrt stays real. Example: X =
                    ' Location gives the peak 2 / (π · Scale), which is 0.6366 for Scale 1.
                    p = 1 - ((X - mvarLocation) / mvarScale) ^ 2
                    C = 2 / (mvarScale * PI)
                    PDF = C * Sqrt(p)
                Else
                    PDF = Double.NaN
                End If
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Overloaded version of PDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, a measure of center, B - STDV

        Public Overloads Function PDF(ByVal X As Double, _
                        ByVal A As Double, ByVal B As Double) As Double
            Dim C As Double, p As Double
            If B > 0 Then
                ' This overload uses the same support rule with center A and radius B. Points
                ' outside it, or a non-positive B, give NaN.
                If X >= A - B And X <= A + B Then
                    p = 1 - ((X - A) / B) ^ 2
                    C = 2 / (B * PI)
                    PDF = C * Sqrt(p)
                Else
                    PDF = Double.NaN
                End If
            Else
                PDF = Double.NaN
            End If
        End Function

        ' Cumulative distribution function, CDF,
        ' Probability P that x is less than or equal to the value specified in CDF

        Public Overrides Function CDF(ByVal X As Double) As Double
            Dim Z As Double, Args As Double
            If mvarScale > 0 Then
                ' Sqrt and Asin return NaN for |Z| above 1, so the range test comes before them. X
                ' outside Location ± Scale gives NaN rather than 0 or 1.
                If X >= mvarLocation - mvarScale And _
                                X <= mvarLocation + mvarScale Then
                    Z = (X - mvarLocation) / mvarScale
                    Args = (1 / PI) * (Z * _
                                    Sqrt(1 - Z ^ 2) + Asin(Z))
                    CDF = 0.5 + Args
                Else
                    CDF = Double.NaN
                End If
            Else
                CDF = Double.NaN
            End If
        End Function

        ' Overloaded version of CDF: P(X)
        ' Optional Paramaters:
        ' A - Location parameter, a measure of center, B - STDV 

        Public Overloads Function CDF(ByVal X As Double, _
                        ByVal A As Double, ByVal B As Double) As Double
            Dim Z As Double, Args As Double
            If B > 0 Then
                ' The same range test protects Sqrt and Asin in the overload, and X outside A ± B
                ' returns NaN.
                If X >= A - B And X <= A + B Then
                    Z = (X - A) / B
                    Args = (1 / PI) * (Z * _
                                    Sqrt(1 - Z ^ 2) + Asin(Z))
                    CDF = 0.5 + Args
                Else
                    CDF = Double.NaN
                End If
            Else
                CDF = Double.NaN
            End If
        End Function
    End Class

End Namespace
