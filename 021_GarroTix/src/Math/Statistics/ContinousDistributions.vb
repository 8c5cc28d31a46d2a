' Implements continuous probability distributions (gamma, generalized gamma, generalized logistic,
' Gompertz, half normal, hyperbolic secant, inverse normal and Laplace) as eight classes that
' derive from DistributionBase and fill in its name, flag, moment, PDF and CDF members. Each class
' keeps its parameters in private fields, and most classes pass a non-positive Scale or Shape
' through a constructor-and-setter rule that replaces it with 1. The instance PDF and CDF read
' those fields. The Overloads versions take the parameters as extra arguments for one call, so
' they skip the replacement and return NaN instead. The formulas call SpecialFunctions (Gamma,
' GammaIncomplete, StdNormalCDF) and Standard (Power, SecH), and the gamma overloads hand large
' Shape values to Distributions.Normal. The only state is the per-instance fields, so members need
' no call order, and a setter change shows up in the next PDF, CDF or moment read.
Imports GarroTix.Math.Functions.Special.Detail

Namespace Math.Statistics
    Namespace Distributions
        ''' <summary>
        ''' Three-parameter gamma. The constructor and setters keep Scale &gt; 0 and 0 &lt; Shape ≤
        ''' 100 at all times: a non-positive Scale becomes 1, a non-positive Shape becomes 1, and a
        ''' Shape above 100 becomes 100.
        ''' </summary>
        Public Class Gamma
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Shift of the distribution. PDF and CDF treat only X strictly above this value as
            ''' inside the support.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0 by the constructor and setter, so dividing X − Location by it in PDF
            ''' and CDF cannot divide by zero.
            ''' </summary>
            Private mvarScale As Double
            ''' <summary>
            ''' Kept in the range (0, 100]. It is the exponent on the standardized point and the
            ''' argument passed to SpecialFunctions.Gamma.
            ''' </summary>
            Private mvarShape As Double
#End Region
#Region " Constructors "
            ''' <summary>
            ''' Invalid arguments are replaced silently rather than raising an exception. Callers
            ''' who need to detect bad input must compare the properties with the values they passed
            ''' in.
            ''' </summary>
            Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)
                ' Location is stored as given, with no check, because any real shift gives a valid
                ' support.
                mvarLocation = Location
                ' Example: Scale −3 or 0 is stored as 1, while Scale 0.25 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
                If Shape > 0.0# Then
                    ' The upper cap of 100 matches the limit tested in PDF and CDF.
                    If Shape <= 100.0# Then mvarShape = Shape Else mvarShape = 100.0#
                Else
                    ' Shape 1 turns the density into (1/Scale)·e^(−(X − Location)/Scale), so a bad
                    ' Shape falls back to a shifted exponential form.
                    mvarShape = 1.0#
                End If
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' No check is made. Changing Location moves where PDF and CDF begin to return
                    ' numbers instead of NaN.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    ' Same rule as the constructor. Zero or a negative value becomes exactly 1,
                    ' not a small positive value, so a caller that sets 0 sees Scale read back as
                    ' 1.
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
            Public Property Shape() As Double
                Get
                    Shape = mvarShape
                End Get
                Set(ByVal value As Double)
                    ' Same clamp as the constructor, so the invariant that PDF and CDF rely on
                    ' also holds after assignment.
                    If value > 0.0# Then
                        ' Example: 250 is stored as 100, 100 stays 100, and 0.5 is kept.
                        If value <= 100.0# Then mvarShape = value Else mvarShape = 100.0#
                    Else
                        mvarShape = 1.0#
                    End If
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Gamma"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    ' A new collection is built on each read and holds one empty string, so
                    ' callers see a count of one. Changing the returned collection does not affect
                    ' later reads.
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    ' Fixed at False. Skew is 2/sqrt(Shape), which stays positive for every Shape
                    ' the class allows.
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    ' Fixed at True. PDF and CDF accept any real X instead of integer points.
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            ''' <summary>
            ''' No bitmap is drawn. Callers receive Nothing for any Width and Height and must handle
            ''' it.
            ''' </summary>
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    ' Example: Location 0, Scale 2, Shape 3 gives mean 6, variance 12 and mode 4.
                    Return mvarLocation + mvarScale * mvarShape
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    ' No median is computed here. Callers must test the result with Double.IsNaN,
                    ' because NaN compares unequal to every value, itself included.
                    Return Double.NaN
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    ' The property is written [Mod] because Mod is a Visual Basic operator
                    ' keyword. The value is Location plus Scale·(Shape − 1), the point where the
                    ' density formula in PDF peaks when Shape is above 1.
                    Return mvarLocation + mvarScale * (mvarShape - 1.0#)
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    ' Pow(Scale, 2) is Scale squared, so doubling Scale multiplies the variance by
                    ' four while Location has no effect.
                    Return System.Math.Pow(mvarScale, 2.0#) * mvarShape
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    ' Shape is always above 0, so neither Sqrt nor the division can fail. Example:
                    ' Shape 4 gives skew 1 and kurtosis 1.5.
                    Return 2.0# / System.Math.Sqrt(mvarShape)
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    ' This is excess kurtosis, measured against a normal curve at 0. It falls
                    ' toward 0 as Shape grows, and reaches 0.06 at the cap of 100.
                    Return 6.0# / mvarShape
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    Return Double.NaN
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Return Double.NaN
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            ''' <summary>
            ''' The Scale and Shape tests hold for any instance because of the clamping, so in
            ''' practice X alone picks the branch. Visual Basic's And evaluates all three
            ''' comparisons, which is harmless here because none has side effects.
            ''' </summary>
            Public Overrides Function PDF(ByVal X As Double) As Double
                ' The test X > Location is strict. At X = Location and below, NaN is returned
                ' rather than 0.
                If mvarScale > 0.0# And mvarShape > 0.0# And X > mvarLocation Then
                    ' The constructor and Shape setter cap Shape at 100, so this NaN branch cannot
                    ' be reached through an instance.
                    If mvarShape <= 100.0# Then
                        ' Reads go through the properties, which return the same fields as
                        ' mvarLocation, mvarScale and mvarShape.
                        Dim EE As Double = (X - Location) / Scale
                        ' EE is strictly positive on this branch, so the power needs no sign
                        ' handling. For Shape below 1 the exponent is negative, and t1 grows
                        ' without bound as X approaches Location from above.
                        Dim t1 As Double = Standard.Power(EE, Shape - 1.0#)
                        ' t2 is the normalizing constant. Gamma(Shape) grows quickly, but at the
                        ' cap of 100 it equals 99! ≈ 9.3e155, which still fits in a Double.
                        Dim t2 As Double = Scale * SpecialFunctions.Gamma(Shape)
                        ' ex is −EE, written as (Location − X)/Scale, so Exp(ex) gives the
                        ' decaying tail factor.
                        Dim ex As Double = (Location - X) / Scale
                        ' Example: Location 0, Scale 1, Shape 2, X 1 gives 1^1/(1·Gamma(2))·e^(−1)
                        ' ≈ 0.368.
                        Return t1 / t2 * System.Math.Exp(ex)
                    Else
                        Return Double.NaN
                    End If
                Else
                    ' Reached when X ≤ Location, including X exactly equal to Location.
                    Return Double.NaN
                End If
            End Function
            ''' <summary>
            ''' The overloads take A, B, C as Location, Scale, Shape for a single call. They ignore
            ''' the instance fields and apply no clamping, so invalid values give NaN instead of
            ''' being replaced.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                ' The guard checks B, C and X itself because these arguments never pass through
                ' the constructor's replacement rule.
                If B > 0.0# And C > 0.0# And X > A Then
                    If C <= 100.0# Then
                        ' Example: X 2, A 0, B 2, C 1 gives EE 1, t1 1, t2 2·Gamma(1) = 2, ex −1,
                        ' and a result of 0.5·e^(−1) ≈ 0.184.
                        Dim EE As Double = (X - A) / B
                        Dim t1 As Double = Standard.Power(EE, C - 1.0#)
                        Dim t2 As Double = B * SpecialFunctions.Gamma(C)
                        Dim ex As Double = (A - X) / B
                        Return t1 / t2 * System.Math.Exp(ex)
                    Else
                        ' For C above 100 this overload evaluates the normal approximation with
                        ' mean A + B·C and deviation B·sqrt(C) at X instead of the gamma formula.
                        ' The instance PDF never gets here because Shape is capped at 100.
                        Dim D As New Distributions.Normal(A + B * C, B * System.Math.Sqrt(C))
                        ' D is built for this one evaluation. Setting it to Nothing afterwards
                        ' only clears the local reference.
                        Dim RES As Double = D.PDF(X)
                        D = Nothing
                        Return RES
                    End If
                Else
                    ' Example: B = 0 gives NaN here, while the constructor would have replaced the
                    ' same Scale with 1.
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                ' Same guards as the instance PDF. X equal to Location returns NaN rather than a
                ' CDF of 0.
                If mvarScale > 0.0# And mvarShape > 0.0# And X > mvarLocation Then
                    If mvarShape <= 100.0# Then
                        ' Argument order is the standardized point (X − Location)/Scale first,
                        ' then Shape.
                        Return SpecialFunctions.GammaIncomplete((X - Location) / Scale, Shape)
                    Else
                        Return Double.NaN
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                If B > 0.0# And C > 0.0# And X > A Then
                    If C <= 100.0# Then
                        ' The result is whatever GammaIncomplete returns, with no extra scaling.
                        ' Example: X 3, A 1, B 2, C 1.5 passes 1 and 1.5.
                        Return SpecialFunctions.GammaIncomplete((X - A) / B, C)
                    Else
                        ' Same C above 100 path as the PDF overload: the normal approximation with
                        ' mean A + B·C and deviation B·sqrt(C) is evaluated at X.
                        Dim D As New Distributions.Normal(A + B * C, B * System.Math.Sqrt(C))
                        ' Example: A 0, B 1, C 144 builds a normal with mean 144 and deviation 12,
                        ' so X = 156 sits one deviation above the mean.
                        Dim RES As Double = D.CDF(X)
                        D = Nothing
                        Return RES
                    End If
                Else
                    ' As in the PDF overload, X ≤ A and non-positive B or C give NaN.
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Unlike the other classes here, the constructor and setters store Location, Scale and
        ''' Shape unchecked. A zero, negative or non-finite value reaches PDF and CDF as given.
        ''' </summary>
        Public Class GeneralizedGamma
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Used as a multiplier of X in PDF and CDF, not as a shift. The transformed point is
            ''' mvarLocation·X.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Passed as the second argument to SpecialFunctions.Gamma in PDF and to
            ''' GammaIncomplete in CDF, and it also appears in the PDF exponent Scale·Shape − 1.
            ''' </summary>
            Private mvarScale As Double
            ''' <summary>
            ''' Exponent applied to mvarLocation·X. Its sign chooses among the three CDF branches.
            ''' </summary>
            Private mvarShape As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)
                mvarLocation = Location
                mvarScale = Scale
                mvarShape = Shape
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' Stored without a check. The next PDF or CDF call uses the new value
                    ' directly, because nothing is cached.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    ' A zero or negative Scale is stored and reaches
                    ' SpecialFunctions.Gamma(mvarScale) in PDF as given.
                    mvarScale = value
                End Set
            End Property
            Public Property Shape() As Double
                Get
                    Shape = mvarShape
                End Get
                Set(ByVal value As Double)
                    ' A Shape of 0 or below is stored. PDF then returns 0, and CDF picks the
                    ' complement branch for a negative value or returns 0 for exactly 0.
                    mvarShape = value
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Generalized Gamma"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Dim a As Double
                    Return a
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
                Dim x As Double
                Return x
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
                Dim x As Double
                Return x
            End Function
#End Region
#Region " Functions "
            ''' <summary>
            ''' The density is built from three parts: the leading factor t1, the constant t2 and
            ''' the exponential of EX.
            ''' </summary>
            Public Overrides Function PDF(ByVal X As Double) As Double
                ' Shape 0 or below returns 0 here rather than NaN, which differs from the other
                ' classes in this file.
                If mvarShape > 0.0# Then
                    Dim EX As Double
                    ' In this formula mvarLocation multiplies X and also appears as a leading
                    ' factor, mvarScale is the argument passed to Gamma, and mvarShape is the
                    ' power applied to Location·X. Example: Location 1, Scale 1, Shape 1 reduces
                    ' the density to e^(−X).
                    Dim t1 As Double = mvarLocation * mvarShape
                    ' When X·Location is negative and the exponent is not a whole number, Math.Pow
                    ' returns NaN, and so does the density.
                    t1 = t1 * System.Math.Pow(X * mvarLocation, mvarScale * mvarShape - 1.0#)
                    ' t2 divides the product, so the density depends on Gamma of mvarScale, not of
                    ' mvarShape.
                    Dim t2 As Double = SpecialFunctions.Gamma(mvarScale)
                    ' Example: Location 1, Shape 2 and X 2 give EX = −(1·2)² = −4.
                    EX = -System.Math.Pow(mvarLocation * X, mvarShape)
                    ' Example: Location 2, Scale 1, Shape 1, X 0.5 gives t1 = 2·1·1^0 = 2, t2 =
                    ' Gamma(1) = 1, EX = −1, and a density of 2·e^(−1) ≈ 0.736.
                    Return t1 / t2 * System.Math.Exp(EX)
                Else
                    Return 0.0#
                End If
            End Function
            ''' <summary>
            ''' A, B and C play the roles of the Location, Scale and Shape fields in the instance
            ''' PDF, and the same formula is applied to them with no checks on A or B.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                If C > 0.0# Then
                    Dim EX As Double
                    Dim t1 As Double = A * C
                    ' Same NaN behaviour as the instance PDF when X·A is negative and B·C − 1 is
                    ' not a whole number.
                    t1 = t1 * System.Math.Pow(X * A, B * C - 1.0#)
                    Dim t2 As Double = SpecialFunctions.Gamma(B)
                    EX = -System.Math.Pow(A * X, C)
                    Return t1 / t2 * System.Math.Exp(EX)
                Else
                    ' C of 0 or below gives 0, matching the instance PDF.
                    Return 0.0#
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If (mvarShape > 0.0#) Then
                    ' Example: Location 1, Shape 2, X 3 passes (1·3)² = 9 together with Scale to
                    ' GammaIncomplete.
                    Return SpecialFunctions.GammaIncomplete(System.Math.Pow(mvarLocation * X, mvarShape), mvarScale)
                Else
                    ' A negative Shape takes the complement of the incomplete gamma term. A Shape
                    ' of exactly 0 falls through to 0. The Shape property reads the same field as
                    ' mvarShape.
                    If (Shape < 0.0#) Then
                        ' With a negative Shape, a product mvarLocation·X of 0 makes Math.Pow
                        ' return +Infinity, and that value is what GammaIncomplete receives.
                        Return 1.0# - SpecialFunctions.GammaIncomplete(System.Math.Pow(mvarLocation * X, mvarShape), mvarScale)
                    Else
                        Return 0.0#
                    End If
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                ' A takes the role of the Location field, B of Scale and C of Shape, with the same
                ' three-way branch on the sign of C as the instance CDF.
                If (C > 0.0#) Then
                    ' Argument order is the transformed point (A·X)^C first, then B.
                    Return SpecialFunctions.GammaIncomplete(System.Math.Pow(A * X, C), B)
                Else
                    If (C < 0.0#) Then
                        ' Complement branch for negative C, matching the instance CDF.
                        Return 1.0# - SpecialFunctions.GammaIncomplete(System.Math.Pow(A * X, C), B)
                    Else
                        ' C exactly 0 returns 0.
                        Return 0.0#
                    End If
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Three-parameter logistic form with z = (X − Location)/Scale. A non-positive Scale or
        ''' Shape is replaced by 1.
        ''' </summary>
        Public Class GeneralizedLogistic
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Shift: z is measured from this value in PDF and CDF.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0, so the divisions by it in PDF and CDF are defined.
            ''' </summary>
            Private mvarScale As Double
            ''' <summary>
            ''' Kept above 0. It is the power applied to 1 + e^(−z) in CDF, and with 1 added in PDF.
            ''' </summary>
            Private mvarShape As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double)
                mvarLocation = Location
                ' Example: Scale −1 becomes 1, and Scale 0.5 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
                ' Only positivity is enforced. Shape has no upper bound in this class.
                If Shape > 0.0# Then mvarShape = Shape Else mvarShape = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' No check, since any real Location only moves the curve along X.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
            Public Property Shape() As Double
                Get
                    Shape = mvarShape
                End Get
                Set(ByVal value As Double)
                    ' Same rule as the constructor. Example: 0 becomes 1 and 3 is kept, with no
                    ' upper limit.
                    If value > 0.0# Then mvarShape = value Else mvarShape = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Generalized Logistic"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    ' A new one-entry collection holding an empty string is returned on each read.
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    ' Fixed at False for every Shape value.
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                ' Always true for an instance, because the constructor and setters keep both
                ' values positive.
                If mvarScale > 0.0# And mvarShape > 0.0# Then
                    ' Exp((Location − X)/Scale) is e^(−z). t1 holds the numerator
                    ' Shape/Scale·e^(−z).
                    Dim t1 As Double = mvarShape / mvarScale * System.Math.Exp((mvarLocation - X) / mvarScale)
                    ' This is the derivative of the CDF below: Shape/Scale·e^(−z)/(1 +
                    ' e^(−z))^(Shape+1). With Shape 1 at X = Location it gives 1/(4·Scale).
                    Dim t2 As Double = System.Math.Pow(1.0# + System.Math.Exp((mvarLocation - X) / mvarScale), mvarShape + 1.0#)
                    ' Example: Shape 2, Scale 1, X = Location gives t1 = 2 and t2 = 2³ = 8, so the
                    ' density is 0.25.
                    Return t1 / t2
                Else
                    Return Double.NaN
                End If
            End Function
            ''' <summary>
            ''' No clamping applies to the per-call arguments, so B and C are checked here and
            ''' non-positive values give NaN.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                If B > 0.0# And C > 0.0# Then
                    Dim t1 As Double = C / B * System.Math.Exp((A - X) / B)
                    Dim t2 As Double = System.Math.Pow(1.0# + System.Math.Exp((A - X) / B), C + 1.0#)
                    ' Example: A 0, B 2, C 1, X 0 gives t1 = 0.5·1 and t2 = 2², so the result is
                    ' 0.125, which is 1/(4·B).
                    Return t1 / t2
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarScale > 0.0# And mvarShape > 0.0# Then
                    ' CDF = (1 + e^(−z))^(−Shape). At X = Location this is 2^(−Shape), for example
                    ' 0.5 for Shape 1 and 0.25 for Shape 2.
                    Dim t1 As Double = System.Math.Pow(1.0# + System.Math.Exp((mvarLocation - X) / mvarScale), mvarShape)
                    ' Far below Location the inner Exp overflows to infinity, Pow stays infinite
                    ' and 1/Infinity gives 0. Far above it the inner Exp goes to 0 and the result
                    ' tends to 1.
                    Return 1.0# / t1
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double, ByVal C As Double) As Double
                If B > 0.0# And C > 0.0# Then
                    ' Example: A 0, B 1, C 3, X 0 gives t1 = 2³ = 8, so the CDF is 0.125.
                    Dim t1 As Double = System.Math.Pow(1.0# + System.Math.Exp((A - X) / B), C)
                    Return 1.0# / t1
                Else
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Two-parameter form with z = (X − Location)/Scale, evaluated through exp(−exp(−z)). A
        ''' non-positive Scale becomes 1.
        ''' </summary>
        Public Class Gompertz
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Shift: z = (X − Location)/Scale in PDF and CDF.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0 by the constructor and setter, so dividing by it is defined.
            ''' </summary>
            Private mvarScale As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double)
                mvarLocation = Location
                ' Example: Scale 0 is stored as 1, and Scale 2.5 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' Stored without a check. It moves the curve along X.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Gompertz"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    ' A new collection is built on each read and holds the single entry shown.
                    res.Add("Gumbel")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Return Nothing
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' t1 is e^(−z)/Scale, because (Location − X)/Scale equals −z.
                    Dim t1 As Double = 1.0# / mvarScale * System.Math.Exp((mvarLocation - X) / mvarScale)
                    ' Same inner exponential as t1. PDF = (1/Scale)·e^(−z)·exp(−e^(−z)), so at X =
                    ' Location the value is e^(−1)/Scale.
                    Dim ex As Double = -1.0# * System.Math.Exp((mvarLocation - X) / mvarScale)
                    Return t1 * System.Math.Exp(ex)
                Else
                    ' Cannot be reached through an instance, because the constructor and setter
                    ' keep Scale above 0.
                    Return Double.NaN
                End If
            End Function
            ''' <summary>
            ''' The overload takes A as Location and B as Scale for a single call and ignores the
            ''' instance fields.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                ' B is checked here because the per-call Scale skips the replacement rule.
                If B > 0.0# Then
                    Dim t1 As Double = 1.0# / B * System.Math.Exp((A - X) / B)
                    Dim ex As Double = -1.0# * System.Math.Exp((A - X) / B)
                    ' Example: A 0, B 1, X 1 gives t1 = e^(−1) ≈ 0.368 and ex ≈ −0.368, so the
                    ' density is about 0.368·0.692 ≈ 0.255.
                    Return t1 * System.Math.Exp(ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    Dim ex As Double = System.Math.Exp((mvarLocation - X) / mvarScale)
                    ' CDF = exp(−exp(−z)). At X = Location this gives e^(−1) ≈ 0.368, not 0.5. It
                    ' tends to 1 as X grows and to 0 as X falls; for very negative z the inner Exp
                    ' overflows to infinity and the result is 0.
                    Return System.Math.Exp(-ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    Dim ex As Double = System.Math.Exp((A - X) / B)
                    ' Example: A 0, B 1, X 1 gives ex = e^(−1) ≈ 0.368 and a CDF of exp(−0.368) ≈
                    ' 0.692.
                    Return System.Math.Exp(-ex)
                Else
                    ' Non-positive B gives NaN.
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Half normal starting at Location. A non-positive Scale becomes 1.
        ''' </summary>
        Public Class HalfNormal
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Lower end of the support. PDF and CDF accept X from this value upward.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0. It divides X − Location in PDF and CDF.
            ''' </summary>
            Private mvarScale As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double)
                mvarLocation = Location
                ' Example: Scale −2 becomes 1, and Scale 2 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' Stored without a check. It sets where the support begins.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Half Normal"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    ' sqrt(2/pi) ≈ 0.798. Example: Location 0, Scale 2 gives a mean of about
                    ' 1.596.
                    Return mvarLocation + mvarScale * System.Math.Sqrt(2.0# / System.Math.PI)
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    ' 0.6745 is the z where 2·Phi(z) − 1 = 0.5, matching CDF below. With Location
                    ' 0 and Scale 1, CDF(0.6745) ≈ 2·0.75 − 1 = 0.5.
                    Return mvarLocation + 0.6745 * mvarScale
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    ' The density is highest at Location and only decreases to the right, so the
                    ' mode is Location itself.
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    ' Example: Scale 2 gives 4·(1 − 2/pi) ≈ 4·0.3634 ≈ 1.454.
                    Return System.Math.Pow(mvarScale, 2.0#) * (1 - 2 / System.Math.PI)
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    ' Skew and Kurtosis are fixed numbers. They do not depend on Location or
                    ' Scale.
                    Return 0.9953
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    ' Skew and this value are the constants of the half normal shape. Kurtosis is
                    ' reported as excess kurtosis, with a normal curve at 0.
                    Return 0.8692
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    ' 0.3186 is the z where 2·Phi(z) − 1 = 0.25, that is Phi(z) = 0.625.
                    Return mvarLocation + 0.3186 * mvarScale
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    ' 1.15 is the z where 2·Phi(z) − 1 = 0.75, that is Phi(z) = 0.875.
                    Return mvarLocation + 1.15 * mvarScale
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' X below Location returns NaN rather than 0, in both PDF and CDF.
                    If X >= mvarLocation Then
                        ' The peak at X = Location is sqrt(2/pi)/Scale ≈ 0.798/Scale, twice the
                        ' height of a normal density with the same Scale.
                        Dim t1 As Double = 1.0# / mvarScale * System.Math.Sqrt(2.0# / System.Math.PI)
                        ' ex is −z²/2. Example: X = Location + Scale gives e^(−0.5) ≈ 0.607, so
                        ' the density is about 0.484/Scale.
                        Dim ex As Double = -0.5 * System.Math.Pow((X - mvarLocation) / mvarScale, 2.0#)
                        Return t1 * System.Math.Exp(ex)
                    Else
                        Return Double.NaN
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
            ''' <summary>
            ''' Takes A as Location and B as Scale for one call, and checks both conditions itself
            ''' since no clamping applies.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    If X >= A Then
                        Dim t1 As Double = 1.0# / B * System.Math.Sqrt(2.0# / System.Math.PI)
                        Dim ex As Double = -0.5 * System.Math.Pow((X - A) / B, 2.0#)
                        Return t1 * System.Math.Exp(ex)
                    Else
                        Return Double.NaN
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    If X >= mvarLocation Then
                        ' 2·Phi(z) − 1 folds the standard normal CDF onto the half line. At X =
                        ' Location z is 0, so the result is 2·0.5 − 1 = 0, and it rises toward 1
                        ' as X grows.
                        CDF = 2.0# * SpecialFunctions.StdNormalCDF((X - mvarLocation) / mvarScale)
                        CDF = CDF - 1.0#
                    Else
                        Return Double.NaN
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    If X >= A Then
                        ' Same two-step assignment to the function name as the instance CDF, with
                        ' A as Location and B as Scale. X below A gives NaN.
                        CDF = 2.0# * SpecialFunctions.StdNormalCDF((X - A) / B)
                        CDF = CDF - 1.0#
                    Else
                        Return Double.NaN
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Symmetric about Location. A non-positive Scale becomes 1.
        ''' </summary>
        Public Class HyperbolicSecant
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Centre of symmetry. Mean, Median and Mode all return this value.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0. It divides X − Location in PDF and CDF, and its square sets Variance.
            ''' </summary>
            Private mvarScale As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double)
                mvarLocation = Location
                ' Example: Scale 0 becomes 1, and Scale 3 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "HyperbolicSecant"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    ' A new one-entry collection holding the single name shown is returned on each
                    ' read.
                    res.Add("Logistic")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    ' Matches the moments below: mean, median and mode all equal Location, and
                    ' skew is 0.
                    IsSimmetric = True
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    ' Variance is (pi·Scale/2)². Example: Scale 2 gives pi² ≈ 9.87.
                    Return System.Math.Pow(System.Math.PI, 2.0#) * System.Math.Pow(mvarScale, 2.0#) / 4.0#
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Return 0.0#
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    ' Excess kurtosis, with a normal curve at 0. It is the same for every Location
                    ' and Scale.
                    Return 2.0#
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    ' Solving (2/pi)·atan(e^z) = 0.25 gives e^z = tan(pi/8) = sqrt(2) − 1, so z =
                    ' −ln(1 + sqrt(2)) ≈ −0.8814. Quartile3 is the mirror image about Location.
                    Return mvarLocation - mvarScale * System.Math.Log(1.0# + System.Math.Sqrt(2.0#))
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Return mvarLocation + mvarScale * System.Math.Log(1.0# + System.Math.Sqrt(2.0#))
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' t1 is the constant factor 1/(pi·Scale). It multiplies SecH of the
                    ' standardized point z below.
                    Dim t1 As Double = 1.0# / (mvarScale * System.Math.PI)
                    Dim t2 As Double = Standard.SecH((X - mvarLocation) / mvarScale)
                    Return t1 * t2
                Else
                    ' Cannot be reached through an instance, because Scale is kept above 0.
                    Return Double.NaN
                End If
            End Function
            ''' <summary>
            ''' The overload takes A as Location and B as Scale and checks B itself, because no
            ''' clamping applies.
            ''' </summary>
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    Dim t1 As Double = 1.0# / (B * System.Math.PI)
                    Dim t2 As Double = Standard.SecH((X - A) / B)
                    Return t1 * t2
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' CDF = (2/pi)·atan(e^z) with z = (X − Location)/Scale. At X = Location this
                    ' is (2/pi)·(pi/4) = 0.5, and it runs from 0 to 1 as z goes from −∞ to +∞.
                    Return 2.0# / System.Math.PI * System.Math.Atan(System.Math.Exp((X - mvarLocation) / mvarScale))
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    ' Example: A 0, B 1, X 1 gives (2/pi)·atan(e) ≈ 0.637·1.218 ≈ 0.776.
                    Return 2.0# / System.Math.PI * System.Math.Atan(System.Math.Exp((X - A) / B))
                Else
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Both Location and Scale are kept positive, because Location divides in PDF, CDF and
        ''' Mode, and Scale divides in Variance, Skew and Kurtosis. A non-positive value becomes 1.
        ''' </summary>
        Public Class InverseNormal
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' The mean, since Mean returns it directly. It is kept above 0 because PDF, CDF and
            ''' Mode divide by it.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0. It divides in Variance, Skew and Kurtosis, and sits under the square
            ''' root in PDF and CDF.
            ''' </summary>
            Private mvarScale As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double)
                ' Unlike the other classes in this file, Location is clamped too: it must be
                ' positive for the inverse normal formulas.
                If Location > 0.0# Then mvarLocation = Location Else mvarLocation = 1.0#
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' Example: −2 becomes 1 and 0.5 is kept. The same rule applies to Scale below.
                    If value > 0.0# Then mvarLocation = value Else mvarLocation = 1.0#
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Inverse Normal"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    IsSimmetric = False
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    ' The mean equals Location directly. Scale only affects the spread.
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    ' No median is computed here. Callers must test the result with Double.IsNaN.
                    Return Double.NaN
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    ' Example: Location 1, Scale 1 gives 1/2·(sqrt(9 + 4) − 3) ≈ 0.5·(3.606 − 3) ≈
                    ' 0.303.
                    Return mvarLocation / (2.0# * mvarScale) * (System.Math.Sqrt(9.0# * System.Math.Pow(mvarLocation, 2.0#) + 4.0# * System.Math.Pow(mvarScale, 2.0#)) - 3.0# * mvarLocation)
                End Get
            End Property
            ''' <summary>
            ''' Example: Location 2, Scale 4 gives variance 8/4 = 2, skew 3·sqrt(0.5) ≈ 2.121 and
            ''' kurtosis 7.5.
            ''' </summary>
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    Return System.Math.Pow(mvarLocation, 3.0#) / mvarScale
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Return 3.0# * System.Math.Sqrt(mvarLocation / mvarScale)
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    Return 15.0# * (mvarLocation / mvarScale)
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    Return Double.NaN
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    Return Double.NaN
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                ' The support is X > 0 whatever Location is. X of 0 or below returns NaN rather
                ' than 0.
                If mvarLocation > 0.0# And mvarScale > 0.0# And X > 0.0# Then
                    ' Reads the Scale property, which returns mvarScale, so it is the same value
                    ' the exponent below uses.
                    Dim t1 As Double = System.Math.Sqrt(Scale / (2.0# * System.Math.PI * System.Math.Pow(X, 3.0#)))
                    ' Example: Location 1, Scale 1, X 1 makes the exponent 0, so the density is
                    ' sqrt(1/(2·pi)) ≈ 0.399.
                    Dim ex As Double = -mvarScale / (2.0# * X) * System.Math.Pow((X - mvarLocation) / mvarLocation, 2.0#)
                    ' The density is t1 times the exponential factor. As X grows, the 1/X³ under
                    ' the root and the exponent both pull it toward 0.
                    Return t1 * System.Math.Exp(ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                ' The overload repeats the positivity checks on A and B itself, because it does
                ' not go through the clamping setters.
                If A > 0.0# And B > 0.0# And X > 0.0# Then
                    Dim t1 As Double = System.Math.Sqrt(B / (2.0# * System.Math.PI * System.Math.Pow(X, 3.0#)))
                    Dim ex As Double = -B / (2.0# * X) * System.Math.Pow((X - A) / A, 2.0#)
                    Return t1 * System.Math.Exp(ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarLocation > 0.0# And mvarScale > 0.0# And X > 0.0# Then
                    ' t1 = sqrt(Scale/X). X > 0 is checked above, so both the division and the
                    ' root are defined.
                    Dim t1 As Double = System.Math.Sqrt(mvarScale / X)
                    ' t2 is the exponent of the second term. If StdNormalCDF returns 0 for a
                    ' far-left argument, Log gives −Infinity, and Exp of the sum is 0, so that
                    ' term drops out instead of producing NaN.
                    Dim t2 As Double = 2.0# * mvarScale / mvarLocation
                    ' First term: Phi(sqrt(Scale/X)·(X/Location − 1)). The partial sum is held in
                    ' the function name and the next statement adds the second term to it.
                    CDF = SpecialFunctions.StdNormalCDF(t1 * ((X - mvarLocation) / mvarLocation))
                    ' Second term of the closed form: Exp(2·Scale/Location) times Phi at
                    ' −sqrt(Scale/X)·(X/Location + 1). The product is formed as Exp(t2 + Log(Phi)),
                    ' so a large Scale/Location does not overflow Exp(t2) on its own. Example:
                    ' Location 1, Scale 1, X 1 gives Phi(0) + e²·Phi(−2) ≈ 0.5 + 7.389·0.02275 ≈
                    ' 0.668.
                    CDF = CDF + System.Math.Exp(t2 + System.Math.Log(SpecialFunctions.StdNormalCDF(t1 * ((-X - mvarLocation) / mvarLocation))))
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If A > 0.0# And B > 0.0# And X > 0.0# Then
                    Dim t1 As Double = System.Math.Sqrt(B / X)
                    ' Example: A 2, B 4, X 2 gives t1 = sqrt(2) and t2 = 4. The first term is
                    ' Phi(0) = 0.5, the second is e⁴·Phi(−2.83) ≈ 54.6·0.0023 ≈ 0.13, and the
                    ' total is about 0.63.
                    Dim t2 As Double = 2.0# * B / A
                    CDF = SpecialFunctions.StdNormalCDF(t1 * ((X - A) / A))
                    ' Same second term as the instance CDF, with A as Location and B as Scale, and
                    ' the same Exp(t2 + Log(Phi)) form for large B/A.
                    CDF = CDF + System.Math.Exp(t2 + System.Math.Log(SpecialFunctions.StdNormalCDF(t1 * ((-X - A) / A))))
                Else
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
        ''' <summary>
        ''' Symmetric about Location. A non-positive Scale becomes 1.
        ''' </summary>
        Public Class Laplace
            Inherits DistributionBase
#Region " Private members "
            ''' <summary>
            ''' Centre of symmetry, and the point where CDF switches between its two branches.
            ''' </summary>
            Private mvarLocation As Double
            ''' <summary>
            ''' Kept above 0. It divides the distance from Location in PDF and CDF.
            ''' </summary>
            Private mvarScale As Double
#End Region
#Region " Constructors "
            Sub New(ByVal Location As Double, ByVal Scale As Double)
                mvarLocation = Location
                ' Example: Scale −1 becomes 1, and Scale 0.5 is kept.
                If Scale > 0.0# Then mvarScale = Scale Else mvarScale = 1.0#
            End Sub
#End Region
#Region " Properties "
            Public Property Location() As Double
                Get
                    Location = mvarLocation
                End Get
                Set(ByVal value As Double)
                    ' Stored without a check. It moves the centre and the CDF split point.
                    mvarLocation = value
                End Set
            End Property
            Public Property Scale() As Double
                Get
                    Scale = mvarScale
                End Get
                Set(ByVal value As Double)
                    If value > 0.0# Then mvarScale = value Else mvarScale = 1.0#
                End Set
            End Property
#End Region
#Region " Base Props "
            Public Overrides ReadOnly Property Name() As String
                Get
                    Name = "Laplace"
                End Get
            End Property
            Public Overrides ReadOnly Property AlternativeNames() As Strings.StringCollection
                Get
                    Dim res As New Strings.StringCollection
                    res.Add("")
                    AlternativeNames = res
                End Get
            End Property
            Public Overrides ReadOnly Property IsSimmetric() As Boolean
                Get
                    IsSimmetric = True
                End Get
            End Property
            Public Overrides ReadOnly Property IsContinous() As Boolean
                Get
                    IsContinous = True
                End Get
            End Property
#End Region
#Region " Base Picture & Critical Values"
            Public Overrides ReadOnly Property Picture(Optional ByVal Width As Integer = 128, Optional ByVal Height As Integer = 72) As System.Drawing.Bitmap
                Get
                    Picture = Nothing
                End Get
            End Property
#End Region
#Region " Moments "
            Public Overrides ReadOnly Property Mean() As Double
                Get
                    ' Mean, median and mode all equal Location because the density is mirrored
                    ' about it.
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Median() As Double
                Get
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property [Mod]() As Double
                Get
                    Return mvarLocation
                End Get
            End Property
            Public Overrides ReadOnly Property Variance() As Double
                Get
                    ' Example: Scale 1 gives variance 2, and Scale 3 gives 18.
                    Return 2.0# * System.Math.Pow(mvarScale, 2.0#)
                End Get
            End Property
            Public Overrides ReadOnly Property Skew() As Double
                Get
                    Return 0.0#
                End Get
            End Property
            Public Overrides ReadOnly Property Kurtosis() As Double
                Get
                    ' Excess kurtosis, with a normal curve at 0. It is the same for every Scale.
                    Return 3.0#
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile1() As Double
                Get
                    ' CDF at Location − Scale·ln 2 is 0.5·exp(−ln 2) = 0.25, so this is the lower
                    ' quartile. Quartile3 mirrors it.
                    Return mvarLocation - mvarScale * System.Math.Log(2.0#)
                End Get
            End Property
            Public Overrides ReadOnly Property Quartile3() As Double
                Get
                    ' Example: Location 0, Scale 1 gives ln 2 ≈ 0.693, and Quartile1 is −0.693.
                    Return mvarLocation + mvarScale * System.Math.Log(2.0#)
                End Get
            End Property
            Public Overrides Function MinCriticalValue(ByVal Percents As Double) As Double
            End Function
            Public Overrides Function MaxCriticalValue(ByVal Percents As Double) As Double
            End Function
#End Region
#Region " Functions "
            Public Overrides Function PDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' The peak at X = Location is 1/(2·Scale), for example 0.5 for Scale 1.
                    Dim t1 As Double = 1.0# / (2.0# * mvarScale)
                    ' Abs makes the exponent depend only on the distance from Location, so the
                    ' density is mirrored about it. Example: Scale 1 and X = Location ± 1 gives
                    ' 0.5·e^(−1) ≈ 0.184.
                    Dim ex As Double = -1.0# * (System.Math.Abs(X - mvarLocation) / mvarScale)
                    Return t1 * System.Math.Exp(ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function PDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    Dim t1 As Double = 1.0# / (2.0# * B)
                    Dim ex As Double = -1.0# * (System.Math.Abs(X - A) / B)
                    Return t1 * System.Math.Exp(ex)
                Else
                    Return Double.NaN
                End If
            End Function
            Public Overrides Function CDF(ByVal X As Double) As Double
                If mvarScale > 0.0# Then
                    ' The Laplace CDF is split at Location. Both branches give 0.5 at X =
                    ' Location, so the function is continuous there. The left branch keeps exp of
                    ' a non-positive number, and the right branch takes the complement of the
                    ' mirrored tail.
                    If X <= mvarLocation Then
                        Dim EE As Double = (X - mvarLocation) / mvarScale
                        ' EE is 0 or negative here, so Exp stays in (0, 1]. Example: X = Location
                        ' − Scale gives 0.5·e^(−1) ≈ 0.184.
                        Return 0.5 * System.Math.Exp(EE)
                    Else
                        Dim EE As Double = (mvarLocation - X) / mvarScale
                        ' Example: X = Location + Scale gives 1 − 0.184 ≈ 0.816, which mirrors the
                        ' left-branch value about 0.5.
                        Return 1.0# - 0.5 * System.Math.Exp(EE)
                    End If
                Else
                    ' Cannot be reached through an instance, because Scale is kept above 0.
                    Return Double.NaN
                End If
            End Function
            Public Overloads Function CDF(ByVal X As Double, ByVal A As Double, ByVal B As Double) As Double
                If B > 0.0# Then
                    ' Same split at A as the instance CDF, for the same continuity at 0.5.
                    If X <= A Then
                        Dim EE As Double = (X - A) / B
                        ' Left branch for X ≤ A. Example: A 0, B 2, X −2 gives 0.5·e^(−1) ≈ 0.184.
                        Return 0.5 * System.Math.Exp(EE)
                    Else
                        Dim EE As Double = (A - X) / B
                        ' Right branch for X above A. As X grows, the Exp term goes to 0 and the
                        ' CDF tends to 1.
                        Return 1.0# - 0.5 * System.Math.Exp(EE)
                    End If
                Else
                    Return Double.NaN
                End If
            End Function
#End Region
        End Class
    End Namespace
End Namespace
