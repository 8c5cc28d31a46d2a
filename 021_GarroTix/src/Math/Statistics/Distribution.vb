Imports GarroTix.Math.Statistics
Imports GarroTix.Math

Namespace Math.Statistics

    '''<summary>
    '''Represents a probability distribution
    '''</summary>
    Public Class Distribution

        '-----------------------------------------------------------------------------------
        'CONSTANTS
        '-----------------------------------------------------------------------------------

        'Represents the minumum number of ranges allowed by class methods
        Private Const MIN_RANGE_COUNT As Integer = 5
        'Represents the maximum number of iterations corresponding to class methods
        Private Const MAX_ITERATIONS As Integer = 679
        'Represents the maximum error tolerated for the incomplete gamma function
        Private Const ERR_CRITICAL_ARGUMENT As Double = 3.481353963319071
        'Represents the maximum error tolerated for the incomplete gamma function
        Private Const ERR_CRITICAL_VALUE As Double = 0.999847504818

        Private mvarDistributionType As DistributionTypeEnum

        '-----------------------------------------------------------------------------------
        'DEFINITIONS
        '-----------------------------------------------------------------------------------

        '''<summary>
        '''Enumerates the currently supported distribution types
        '''</summary>
        Public Enum DistributionTypeEnum
            ''' <summary>
            ''' Members have no explicit values, so each takes its position counting from 0:
            ''' Bernoulli is 0 and Weinbull is 37. Inserting or reordering a member shifts the
            ''' number of every later member. That changes the meaning of any value that callers
            ''' store, cast or compare as an integer.
            ''' </summary>
            Bernoulli
            Beta
            Binomial
            Bradford
            Burr
            Cauchy
            Chi
            Cosine
            DoubleGamma
            DoubleWeinbull
            Exponential
            ExtremeLB
            ExtremeValue
            F
            Fisk
            FoldedNormal
            Gamma
            GeneralizedGamma
            GeneralizedLogistic
            Geometric
            Gompertz
            HalfNormal
            HyperbolicSecant
            InverseNormal
            Laplace
            Logistic
            LogNormal
            Nakagami
            Normal
            Pareto
            Poisson
            Rayleigh
            Reciprocal
            Rectangular
            Semicircular
            StudentT
            Triangular
            Weinbull
            Discrete
            General
        End Enum

        '-----------------------------------------------------------------------------------
        'MEMBERS
        '-----------------------------------------------------------------------------------

        '''<summary>
        '''Returns the probability density function corresponding to the provided distribution
        '''type for given X.
        '''</summary>
        '''
        '''<param name="X">
        '''A number between minus infinity and infinity for which the distribution is sampled.
        '''</param>
        '''
        '''<param name="DistributionType">
        '''The distribution type, as specified in the DistributionTypeEnum.
        '''</param>
        '''
        '''<param name="Location">
        '''The distribution location parameter.
        '''</param>
        '''
        '''<param name="Scale">
        '''The distribution scale parameter.
        '''</param>
        '''
        '''<param name="Parameters">
        '''A numeric vector representing the extra parameters family specific that certain
        '''distributions require (e.g. shape parameters).
        '''</param>
        '''
        '''<returns>
        '''The calculated probability density for given X. If problems arise or for discrete
        '''types the result is an absolute value kept in the range [0, 1]. For continuous distributions
        '''problems are signalised through double.NaN values(corresponding NaN values are returned).
        '''</returns>
        Public Shared Function PDF(ByVal X As Double, ByVal DistributionType As DistributionTypeEnum,
                                   ByVal Location As Double, ByVal Scale As Double,
                                   Optional ByVal Parameters() As Double = Nothing) As Double

            ' There is no Case Else. A DistributionTypeEnum value outside the declared members,
            ' such as one cast from an arbitrary integer, falls through the Select, and the
            ' function returns 0.0, the default for Double. The range overload and CDF behave the
            ' same way.
            Select Case DistributionType
                Case DistributionTypeEnum.Bernoulli
                    ' Bernoulli is the one case in this Select that indexes Parameters without
                    ' testing it for Nothing, so a missing array raises NullReferenceException
                    ' here instead of returning 0.0. CInt rounds to the nearest whole number with
                    ' ties to even: X = 2.5 becomes 2 and X = 3.5 becomes 4. A value outside the
                    ' Integer range raises OverflowException.
                    Return BernoulliPDF(CInt(X), CInt(Parameters(0)))
                Case DistributionTypeEnum.Beta
                    ' Beta, Binomial and Burr read two entries, so Parameters needs at least two
                    ' elements. A one-element array raises IndexOutOfRangeException rather than
                    ' returning 0.0, because only Nothing is tested.
                    If (Not (Parameters Is Nothing)) Then Return BetaPDF(X, Location, Scale, Parameters(0), Parameters(1))
                    Return 0.0
                Case DistributionTypeEnum.Binomial
                    ' BinomialPDF declares X and TargetSuccesses as Long, so the Double values
                    ' passed here are rounded to whole numbers on the way in, ties to even.
                    If (Not (Parameters Is Nothing)) Then Return BinomialPDF(X, Parameters(0), Parameters(1))
                    Return 0.0
                Case DistributionTypeEnum.Bradford
                    If (Not (Parameters Is Nothing)) Then Return BradfordPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Burr
                    If (Not (Parameters Is Nothing)) Then Return BurrPDF(X, Location, Scale, Parameters(0), Parameters(1))
                    Return 0.0
                Case DistributionTypeEnum.Cauchy
                    Return CauchyPDF(X, Location, Scale)
                Case DistributionTypeEnum.Chi
                    If (Not (Parameters Is Nothing)) Then Return ChiPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Cosine
                    Return CosinePDF(X, Location, Scale)
                Case DistributionTypeEnum.DoubleGamma
                    If (Not (Parameters Is Nothing)) Then Return DoubleGammaPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.DoubleWeinbull
                    ' CInt rounds the shape before it reaches the Double parameter of
                    ' DoubleWeinbullPDF, so 2.5 becomes 2 and 3.5 becomes 4. The CDF and CV paths
                    ' also round it, which keeps all three entry points on the same whole-number
                    ' shape.
                    If (Not (Parameters Is Nothing)) Then Return DoubleWeinbullPDF(X, Location, Scale, CInt(Parameters(0)))
                    Return 0.0
                Case DistributionTypeEnum.Exponential
                    Return ExponentialPDF(X, Location, Scale)
                Case DistributionTypeEnum.ExtremeLB
                    If (Not (Parameters Is Nothing)) Then Return ExtremeLBPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.ExtremeValue
                    Return ExtremeValuePDF(X, Location, Scale)
                Case DistributionTypeEnum.F
                    ' FPDF declares both degrees of freedom as Integer, so fractional values in
                    ' Parameters are rounded to the nearest whole number, ties to even, before
                    ' use.
                    If (Not (Parameters Is Nothing)) Then Return FPDF(X, Parameters(0), Parameters(1))
                    Return 0.0
                Case DistributionTypeEnum.Fisk
                    If (Not (Parameters Is Nothing)) Then Return FiskPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.FoldedNormal
                    Return FoldedNormalPDF(X, Location, Scale)
                Case DistributionTypeEnum.Gamma
                    If (Not (Parameters Is Nothing)) Then Return GammaPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.GeneralizedGamma
                    If (Not (Parameters Is Nothing)) Then Return GeneralizedGammaPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.GeneralizedLogistic
                    If (Not (Parameters Is Nothing)) Then Return GeneralizedLogisticPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Geometric
                    If (Not (Parameters Is Nothing)) Then Return GeometricPDF(X, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Gompertz
                    Return GompertzPDF(X, Location, Scale)
                Case DistributionTypeEnum.HalfNormal
                    Return HalfNormalPDF(X, Location, Scale)
                Case DistributionTypeEnum.HyperbolicSecant
                    Return HyperbolicSecantPDF(X, Location, Scale)
                Case DistributionTypeEnum.InverseNormal
                    Return InverseNormalPDF(X, Location, Scale)
                Case DistributionTypeEnum.Laplace
                    Return LaplacePDF(X, Location, Scale)
                Case DistributionTypeEnum.Logistic
                    Return LogisticPDF(X, Location, Scale)
                Case DistributionTypeEnum.LogNormal
                    Return LogNormalPDF(X, Location, Scale)
                Case DistributionTypeEnum.Nakagami
                    If (Not (Parameters Is Nothing)) Then Return NakagamiPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Normal
                    Return NormalPDF(X, Location, Scale)
                Case DistributionTypeEnum.Pareto
                    Return ParetoPDF(X, Location, Scale)
                Case DistributionTypeEnum.Poisson
                    ' PoissonPDF takes X as Integer, so a fractional X is rounded on the way in: X
                    ' = 2.4 is evaluated as 2.
                    If (Not (Parameters Is Nothing)) Then Return PoissonPDF(X, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Rayleigh
                    ' Only Scale is forwarded; Location and Parameters play no part for Rayleigh.
                    Return RayleighPDF(X, Scale)
                Case DistributionTypeEnum.Reciprocal
                    Return ReciprocalPDF(X, Location, Scale)
                Case DistributionTypeEnum.Rectangular
                    Return RectangularPDF(X, Location, Scale)
                Case DistributionTypeEnum.Semicircular
                    Return SemicircularPDF(X, Location, Scale)
                Case DistributionTypeEnum.StudentT
                    ' StudentTPDF takes the degrees of freedom as Integer, so Parameters(0) = 4.6
                    ' is evaluated as 5.
                    If (Not (Parameters Is Nothing)) Then Return StudentTPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Triangular
                    If (Not (Parameters Is Nothing)) Then Return TriangularPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
                Case DistributionTypeEnum.Weinbull
                    If (Not (Parameters Is Nothing)) Then Return WeinbullPDF(X, Location, Scale, Parameters(0))
                    Return 0.0
            End Select

        End Function

        '''<summary>
        '''Returns the probability of outcomes assigned to the range [X1, X2] based on provided distribution
        '''type and parameters.
        '''</summary>
        Public Shared Function PDF(ByVal X1 As Double, ByVal X2 As Double, ByVal DistributionType As DistributionTypeEnum,
                                   ByVal Location As Double, ByVal Scale As Double,
                                   Optional ByVal Parameters() As Double = Nothing) As Double

            ' Each case subtracts two CDF values taken with the same Location, Scale and
            ' Parameters. Abs makes the bounds order-free: X1 = 3, X2 = 1 returns the same as X1 =
            ' 1, X2 = 3. Apart from StudentT, no case tests Parameters for Nothing, so any family
            ' that reads Parameters raises NullReferenceException when it is missing.
            Select Case DistributionType
                Case DistributionTypeEnum.Bernoulli
                    Return System.Math.Abs(BernoulliCDF(X2, Parameters(0)) - BernoulliCDF(X1, Parameters(0)))
                Case DistributionTypeEnum.Beta
                    Return System.Math.Abs(BetaCDF(X2, Location, Scale, Parameters(0), Parameters(1)) - BetaCDF(X1, Location, Scale, Parameters(0), Parameters(1)))
                Case DistributionTypeEnum.Binomial
                    Return System.Math.Abs(BinomialCDF(X2, Parameters(0), Parameters(1)) - BinomialCDF(X1, Parameters(0), Parameters(1)))
                Case DistributionTypeEnum.Bradford
                    Return System.Math.Abs(BradfordCDF(X2, Location, Scale, Parameters(0)) - BradfordCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Burr
                    Return System.Math.Abs(BurrCDF(X2, Location, Scale, Parameters(0), Parameters(1)) - BurrCDF(X1, Location, Scale, Parameters(0), Parameters(1)))
                Case DistributionTypeEnum.Cauchy
                    Return System.Math.Abs(CauchyCDF(X2, Location, Scale) - CauchyCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Chi
                    Return System.Math.Abs(ChiCDF(X2, Location, Scale, Parameters(0)) - ChiCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Cosine
                    Return System.Math.Abs(CosineCDF(X2, Location, Scale) - CosineCDF(X1, Location, Scale))
                Case DistributionTypeEnum.DoubleGamma
                    Return System.Math.Abs(DoubleGammaCDF(X2, Location, Scale, Parameters(0)) - DoubleGammaCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.DoubleWeinbull
                    Return System.Math.Abs(DoubleWeinbullCDF(X2, Location, Scale, Parameters(0)) - DoubleWeinbullCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Exponential
                    Return System.Math.Abs(ExponentialCDF(X2, Location, Scale) - ExponentialCDF(X1, Location, Scale))
                Case DistributionTypeEnum.ExtremeLB
                    Return System.Math.Abs(ExtremeLBCDF(X2, Location, Scale, Parameters(0)) - ExtremeLBCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.ExtremeValue
                    Return System.Math.Abs(ExtremeValueCDF(X2, Location, Scale) - ExtremeValueCDF(X1, Location, Scale))
                Case DistributionTypeEnum.F
                    Return System.Math.Abs(FCDF(X2, Parameters(0), Parameters(1)) - FCDF(X1, Parameters(0), Parameters(1)))
                Case DistributionTypeEnum.Fisk
                    Return System.Math.Abs(FiskCDF(X2, Location, Scale, Parameters(0)) - FiskCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.FoldedNormal
                    Return System.Math.Abs(FoldedNormalCDF(X2, Location, Scale) - FoldedNormalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Gamma
                    Return System.Math.Abs(GammaCDF(X2, Location, Scale, Parameters(0)) - GammaCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.GeneralizedGamma
                    Return System.Math.Abs(GeneralizedGammaCDF(X2, Location, Scale, Parameters(0)) - GeneralizedGammaCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.GeneralizedLogistic
                    Return System.Math.Abs(GeneralizedLogisticCDF(X2, Location, Scale, Parameters(0)) - GeneralizedLogisticCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Geometric
                    Return System.Math.Abs(GeometricCDF(X2, Parameters(0)) - GeometricCDF(X1, Parameters(0)))
                Case DistributionTypeEnum.Gompertz
                    Return System.Math.Abs(GompertzCDF(X2, Location, Scale) - GompertzCDF(X1, Location, Scale))
                Case DistributionTypeEnum.HalfNormal
                    Return System.Math.Abs(HalfNormalCDF(X2, Location, Scale) - HalfNormalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.HyperbolicSecant
                    Return System.Math.Abs(HyperbolicSecantCDF(X2, Location, Scale) - HyperbolicSecantCDF(X1, Location, Scale))
                Case DistributionTypeEnum.InverseNormal
                    Return System.Math.Abs(InverseNormalCDF(X2, Location, Scale) - InverseNormalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Laplace
                    Return System.Math.Abs(LaplaceCDF(X2, Location, Scale) - LaplaceCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Logistic
                    Return System.Math.Abs(LogisticCDF(X2, Location, Scale) - LogisticCDF(X1, Location, Scale))
                Case DistributionTypeEnum.LogNormal
                    Return System.Math.Abs(LogNormalCDF(X2, Location, Scale) - LogNormalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Nakagami
                    Return System.Math.Abs(NakagamiCDF(X2, Location, Scale, Parameters(0)) - NakagamiCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Normal
                    Return System.Math.Abs(NormalCDF(X2, Location, Scale) - NormalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Pareto
                    Return System.Math.Abs(ParetoCDF(X2, Location, Scale) - ParetoCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Poisson
                    Return System.Math.Abs(PoissonCDF(X2, Parameters(0)) - PoissonCDF(X1, Parameters(0)))
                Case DistributionTypeEnum.Rayleigh
                    Return System.Math.Abs(RayleighCDF(X2, Scale) - RayleighCDF(X1, Scale))
                Case DistributionTypeEnum.Reciprocal
                    Return System.Math.Abs(ReciprocalCDF(X2, Location, Scale) - ReciprocalCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Rectangular
                    Return System.Math.Abs(RectangularCDF(X2, Location, Scale) - RectangularCDF(X1, Location, Scale))
                Case DistributionTypeEnum.Semicircular
                    Return System.Math.Abs(SemicircularCDF(X2, Location, Scale) - SemicircularCDF(X1, Location, Scale))
                Case DistributionTypeEnum.StudentT
                    If (Not (Parameters Is Nothing)) Then Return System.Math.Abs(StudentTCDF(X2, Location, Scale, Parameters(0)) - StudentTCDF(X1, Location, Scale, Parameters(0)))
                    ' Double.MinValue is the most negative finite Double, about -1.8E+308, not the
                    ' smallest positive value. Every other result of this overload passes through
                    ' Abs, so this is the only negative value it can return, and a caller has to
                    ' test for it explicitly.
                    Return Double.MinValue
                Case DistributionTypeEnum.Triangular
                    Return System.Math.Abs(TriangularCDF(X2, Location, Scale, Parameters(0)) - TriangularCDF(X1, Location, Scale, Parameters(0)))
                Case DistributionTypeEnum.Weinbull
                    Return System.Math.Abs(WeinbullCDF(X2, Location, Scale, Parameters(0)) - WeinbullCDF(X1, Location, Scale, Parameters(0)))
            End Select

        End Function

        '''<summary>
        '''Returns the cumulative distribution function corresponding to the provided distribution
        '''type for the specified X.
        '''</summary>
        '''
        '''<param name="X">
        '''A number between minus infinity and infinity for which the distribution is sampled.
        '''</param>
        '''
        '''<param name="DistributionType">
        '''The distribution type, as specified in the DistributionTypeEnum.
        '''</param>
        '''
        '''<param name="Location">
        '''The distribution location parameter.
        '''</param>
        '''
        '''<param name="Scale">
        '''The distribution scale parameter.
        '''</param>
        '''
        '''<param name="Parameters">
        '''A numeric vector representing the extra parameters family specific that certain
        '''distributions require (e.g. shape parameters).
        '''</param>
        '''
        '''<returns>
        '''The calculated result. If problems arise or for discrete types the result is an absolute
        '''value kept in the range [0, 1]. For continuous distributions problems are signalised through
        '''double.NaN values.
        '''</returns>
        Public Shared Function CDF(ByVal X As Double, ByVal DistributionType As DistributionTypeEnum,
                                   ByVal Location As Double, ByVal Scale As Double,
                                   Optional ByVal Parameters() As Double = Nothing) As Double

            ' As in the range overload, only StudentT tests Parameters for Nothing. Other families
            ' that index Parameters raise NullReferenceException when it is missing. Bernoulli,
            ' Binomial, DoubleWeinbull, F, Poisson and StudentT declare Integer or Long parameters
            ' in their CDF signatures, so implicit conversion rounds the Double values they
            ' receive, ties to even.
            Select Case DistributionType
                Case DistributionTypeEnum.Bernoulli
                    Return BernoulliCDF(X, Parameters(0))
                Case DistributionTypeEnum.Beta
                    Return BetaCDF(X, Location, Scale, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Binomial
                    Return BinomialCDF(X, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Bradford
                    Return BradfordCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Burr
                    Return BurrCDF(X, Location, Scale, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Cauchy
                    Return CauchyCDF(X, Location, Scale)
                Case DistributionTypeEnum.Chi
                    Return ChiCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Cosine
                    Return CosineCDF(X, Location, Scale)
                Case DistributionTypeEnum.DoubleGamma
                    Return DoubleGammaCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.DoubleWeinbull
                    Return DoubleWeinbullCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Exponential
                    Return ExponentialCDF(X, Location, Scale)
                Case DistributionTypeEnum.ExtremeLB
                    Return ExtremeLBCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.ExtremeValue
                    Return ExtremeValueCDF(X, Location, Scale)
                Case DistributionTypeEnum.F
                    Return FCDF(X, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Fisk
                    Return FiskCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.FoldedNormal
                    Return FoldedNormalCDF(X, Location, Scale)
                Case DistributionTypeEnum.Gamma
                    Return GammaCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.GeneralizedGamma
                    Return GeneralizedGammaCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.GeneralizedLogistic
                    Return GeneralizedLogisticCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Geometric
                    Return GeometricCDF(X, Parameters(0))
                Case DistributionTypeEnum.Gompertz
                    Return GompertzCDF(X, Location, Scale)
                Case DistributionTypeEnum.HalfNormal
                    Return HalfNormalCDF(X, Location, Scale)
                Case DistributionTypeEnum.HyperbolicSecant
                    Return HyperbolicSecantCDF(X, Location, Scale)
                Case DistributionTypeEnum.InverseNormal
                    Return InverseNormalCDF(X, Location, Scale)
                Case DistributionTypeEnum.Laplace
                    Return LaplaceCDF(X, Location, Scale)
                Case DistributionTypeEnum.Logistic
                    Return LogisticCDF(X, Location, Scale)
                Case DistributionTypeEnum.LogNormal
                    Return LogNormalCDF(X, Location, Scale)
                Case DistributionTypeEnum.Nakagami
                    Return NakagamiCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Normal
                    Return NormalCDF(X, Location, Scale)
                Case DistributionTypeEnum.Pareto
                    Return ParetoCDF(X, Location, Scale)
                Case DistributionTypeEnum.Poisson
                    Return PoissonCDF(X, Parameters(0))
                Case DistributionTypeEnum.Rayleigh
                    Return RayleighCDF(X, Scale)
                Case DistributionTypeEnum.Reciprocal
                    Return ReciprocalCDF(X, Location, Scale)
                Case DistributionTypeEnum.Rectangular
                    Return RectangularCDF(X, Location, Scale)
                Case DistributionTypeEnum.Semicircular
                    Return SemicircularCDF(X, Location, Scale)
                Case DistributionTypeEnum.StudentT
                    If (Not (Parameters Is Nothing)) Then Return StudentTCDF(X, Location, Scale, Parameters(0))
                    ' This is the same Double.MinValue signal as in the range overload. Its value
                    ' is negative, so it cannot be mistaken for a probability.
                    Return Double.MinValue
                Case DistributionTypeEnum.Triangular
                    Return TriangularCDF(X, Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Weinbull
                    Return WeinbullCDF(X, Location, Scale, Parameters(0))
            End Select

        End Function

        '''<summary>
        '''Returns the distribution specific characteristic values.
        '''</summary>
        '''
        '''<remarks>
        '''If a specific characteristic value is variable or cannot be calculated the result is a double.NaN.
        '''</remarks>
        Public Shared Function CV(ByVal DistributionType As DistributionTypeEnum,
                                  ByVal Location As Double, ByVal Scale As Double,
                                  Optional ByVal Parameters() As Double = Nothing) As DistributionCharacteristicValues

            ' GeneralizedGamma has no case here. That type, like any undeclared enum value, falls
            ' through, and the function returns the default value of
            ' DistributionCharacteristicValues without computing anything. Rayleigh ignores
            ' Location and Parameters. Every other family that reads Parameters raises
            ' NullReferenceException when it is Nothing.
            Select Case DistributionType
                Case DistributionTypeEnum.Bernoulli
                    Return BernoulliCV(Parameters(0))
                Case DistributionTypeEnum.Beta
                    Return BetaCV(Location, Scale, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Binomial
                    Return BinomialCV(Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Bradford
                    Return BradfordCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Burr
                    Return BurrCV(Location, Scale, Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Cauchy
                    Return CauchyCV(Location, Scale)
                Case DistributionTypeEnum.Chi
                    Return ChiCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Cosine
                    Return CosineCV(Location, Scale)
                Case DistributionTypeEnum.DoubleGamma
                    Return DoubleGammaCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.DoubleWeinbull
                    ' CInt rounds the shape here just as in the PDF path. A shape of 0.4 becomes
                    ' 0, which makes (Shape + 2) / Shape in DoubleWeinbullCV a division by zero.
                    Return DoubleWeinbullCV(Location, Scale, CInt(Parameters(0)))
                Case DistributionTypeEnum.Exponential
                    Return ExponentialCV(Location, Scale)
                Case DistributionTypeEnum.ExtremeLB
                    Return ExtremeLBCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.ExtremeValue
                    Return ExtremeValueCV(Location, Scale)
                Case DistributionTypeEnum.F
                    Return FCV(Parameters(0), Parameters(1))
                Case DistributionTypeEnum.Fisk
                    Return FiskCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.FoldedNormal
                    Return FoldedNormalCV(Location, Scale)
                Case DistributionTypeEnum.Gamma
                    Return GammaCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.GeneralizedLogistic
                    Return GeneralizedLogisticCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Geometric
                    Return GeometricCV(Parameters(0))
                Case DistributionTypeEnum.Gompertz
                    Return GompertzCV(Location, Scale)
                Case DistributionTypeEnum.HalfNormal
                    Return HalfNormalCV(Location, Scale)
                Case DistributionTypeEnum.HyperbolicSecant
                    Return HyperbolicSecantCV(Location, Scale)
                Case DistributionTypeEnum.InverseNormal
                    Return InverseNormalCV(Location, Scale)
                Case DistributionTypeEnum.Laplace
                    Return LaplaceCV(Location, Scale)
                Case DistributionTypeEnum.Logistic
                    Return LogisticCV(Location, Scale)
                Case DistributionTypeEnum.LogNormal
                    Return LogNormalCV(Location, Scale)
                Case DistributionTypeEnum.Nakagami
                    Return NakagamiCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Normal
                    Return NormalCV(Location, Scale)
                Case DistributionTypeEnum.Pareto
                    Return ParetoCV(Location, Scale)
                Case DistributionTypeEnum.Poisson
                    Return PoissonCV(Parameters(0))
                Case DistributionTypeEnum.Rayleigh
                    Return RayleighCV(Scale)
                Case DistributionTypeEnum.Reciprocal
                    Return ReciprocalCV(Location, Scale)
                Case DistributionTypeEnum.Rectangular
                    Return RectangularCV(Location, Scale)
                Case DistributionTypeEnum.Semicircular
                    Return SemicircularCV(Location, Scale)
                Case DistributionTypeEnum.StudentT
                    Return StudentTCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Triangular
                    Return TriangularCV(Location, Scale, Parameters(0))
                Case DistributionTypeEnum.Weinbull
                    Return WeinbullCV(Location, Scale, Parameters(0))
            End Select

        End Function

        '''<summary>
        '''Bernoulli PDF
        '''
        '''X        - (random variable) represents the number of successes
        '''NumberOfTrials - the number of independent trials having the same success probability p
        '''</summary>
        Public Shared Function BernoulliPDF(ByVal X As Long, ByVal NumberOfTrials As Integer) As Double

            Return Probability.Combination(X, NumberOfTrials)

        End Function

        '''<summary>
        '''Beta PDF
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape1   - shape parameter 1
        '''Shape2   - shape parameter 2
        '''</summary>
        Public Shared Function BetaPDF(ByVal X As Double,
                                       ByVal Location As Double, ByVal Scale As Double,
                                       ByVal Shape1 As Double, ByVal Shape2 As Double) As Double

            ' F1 is the Gamma of the summed shapes. F2 is the product of the single-shape Gammas
            ' times the interval width raised to Shape1 + Shape2 - 1. F3 holds the distances from
            ' X to each end of [Location, Scale], each raised to its Shape - 1. With Shape1 =
            ' Shape2 = 1, every exponent passed to Power is 0.
            Dim F1, F2, F3 As Double
            F1 = SpecialFunctions.Gamma(Shape1 + Shape2)
            F2 = SpecialFunctions.Gamma(Shape1) * SpecialFunctions.Gamma(Shape2) * Standard.Power(Scale - Location, Shape1 + Shape2 - 1)
            F3 = Standard.Power(X - Location, Shape1 - 1) * Standard.Power(Scale - X, Shape2 - 1)

            Return F3 * (F1 / F2)

        End Function

        '''<summary>
        '''Binomial PDF
        '''
        '''X               - (random variable) represents the number of successes
        '''NumberOfTrials  - number of independent trials with success probability p
        '''TargetSuccesses - number of desired event successes
        '''</summary>
        Public Shared Function BinomialPDF(ByVal X As Long, ByVal NumberOfTrials As Double, ByVal TargetSuccesses As Long) As Double

            ' NumberOfTrials is the base raised to X, and 1 - NumberOfTrials is raised to
            ' TargetSuccesses - X, so a value outside [0, 1] makes one of the two bases negative.
            ' TargetSuccesses is the count from which X is chosen.
            Dim F1, F2, F3 As Double
            F1 = Probability.Combination(TargetSuccesses, X)
            F2 = Standard.Power(NumberOfTrials, X)
            F3 = Standard.Power(1 - NumberOfTrials, TargetSuccesses - X)

            Return F1 * F2 * F3

        End Function

        '''<summary>
        '''Bradford PDF
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function BradfordPDF(ByVal X As Double,
                                           ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            ' F1 grows linearly from Scale - Location at X = Location to (Shape + 1) * (Scale -
            ' Location) at X = Scale. For example, Location 0, Scale 1 and Shape 1 give about
            ' 1.4427 at X = 0 and 0.7213 at X = 1. Shape = 0 returns NaN from 0 / 0, since Log(1)
            ' is 0.
            F1 = Shape * (X - Location) + Scale - Location
            F2 = Shape / (F1 * System.Math.Log(Shape + 1))

            Return F2

        End Function

        '''<summary>
        '''Burr PDF
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape1   - shape parameter 1
        '''Shape2   - shape parameter 2
        '''</summary>
        Public Shared Function BurrPDF(ByVal X As Double,
                                       ByVal Location As Double, ByVal Scale As Double,
                                       ByVal Shape1 As Double, ByVal Shape2 As Double) As Double

            Dim F1, F2 As Double
            ' Shape1 * Shape2 / Scale evaluates left to right as (Shape1 * Shape2) / Scale. F2
            ' then multiplies by (1 + z^(-Shape1))^(-Shape2 - 1), using the same z = (X -
            ' Location) / Scale.
            F1 = Shape1 * Shape2 / Scale * Standard.Power((X - Location) / Scale, -Shape1 - 1)
            F2 = F1 * Standard.Power(1 + Standard.Power((X - Location) / Scale, -Shape1), -Shape2 - 1)

            Return F2

        End Function

        '''<summary>
        '''Cauchy PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function CauchyPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            ' X is ByVal, so reusing it as a scratch variable leaves the caller's value untouched.
            ' At X = Location with Scale 1 the denominator is PI and the result is about 0.3183.
            ' Scale = 0 returns NaN, because Double division does not throw.
            X = Scale * System.Math.PI * (1 + ((X - Location) / Scale) ^ 2)
            X = 1 / X

            Return X

        End Function

        '''<summary>
        '''Chi PDF
        '''
        '''X                - (random variable)
        '''Location         - location parameter
        '''Scale            - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function ChiPDF(ByVal X As Double,
                                      ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As Double

            Dim F1, F2 As Double
            F1 = Standard.Power((X - Location) / Scale, DegreesOfFreedom - 1)
            F2 = Scale * SpecialFunctions.Gamma(DegreesOfFreedom / 2) * Standard.Power(2, DegreesOfFreedom / 2 - 1)

            Dim E As Double = -0.5 * Standard.Power((X - Location) / Scale, 2)

            Return F1 / F2 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Cosine PDF
        '''
        '''X        - (random variable) as expected lies within [Location - PI * Scale/2, Location + PI * Scale/2]
        '''Location - location parameter (represents the mean, median and mode of the distribution)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function CosinePDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            ' At X = Location the cosine term is 1, so the peak is 1 / (PI * Scale), about 0.3183
            ' for Scale 1. The expression reaches 0 at X = Location ± PI * Scale. X beyond those
            ' points gives the same value as X shifted back by 2 * PI * Scale.
            Return 1 / (2 * Scale * System.Math.PI) * (1 + System.Math.Cos((X - Location) / Scale))

        End Function

        '''<summary>
        '''Double Gamma PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function DoubleGammaPDF(ByVal X As Double,
                                              ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            F1 = System.Math.Abs(Standard.Power((X - Location) / Scale, Shape - 1))
            F2 = 1 / (2 * Scale * SpecialFunctions.Gamma(Shape))

            ' E uses the absolute distance, so the exponential factor is the same on both sides of
            ' Location. At X = Location it is 1.
            Dim E As Double = -1 * System.Math.Abs((X - Location) / Scale)

            Return F1 * F2 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Double Weinbull PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function DoubleWeinbullPDF(ByVal X As Double,
                                                 ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1 As Double
            F1 = Shape / (2 * Scale) * System.Math.Abs(Standard.Power((X - Location) / Scale, Shape - 1))

            Dim E As Double = -1 * System.Math.Abs(Standard.Power((X - Location) / Scale, Shape))

            Return F1 * System.Math.Exp(E)

        End Function

        ''' <summary>
        ''' This is the lower-bounded extreme value density. With z = (X - Location) / Scale it is
        ''' (Shape / Scale) * z^(-Shape - 1) * exp(-z^(-Shape)).
        ''' </summary>
        Public Shared Function ExtremeLBPDF(ByVal X As Double,
                                            ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1 As Double
            F1 = Shape / Scale * Standard.Power((X - Location) / Scale, -Shape - 1)

            Dim E As Double = Standard.Power((X - Location) / Scale, -Shape)

            Return F1 * System.Math.Exp(-E)

        End Function

        '''<summary>
        '''Extreme Value PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ExtremeValuePDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

        End Function

        '''<summary>
        '''Exponential PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ExponentialPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            ' At X = Location the exponent is 0 and the result is 1 / Scale, for example 0.5 for
            ' Scale 2. One Scale further the result is 0.5 * e^-1, about 0.1839.
            Dim F1 As Double = 1 / Scale
            Dim E As Double = (Location - X) / Scale

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''F PDF
        '''
        '''X                  - (random variable)
        '''DegreesOfFreedomA  - the number of degrees of freedom A
        '''DegreesOfFreedomB  - the nummber of degrees of freedom B
        '''</summary>
        Public Shared Function FPDF(ByVal X As Double, ByVal DegreesOfFreedomA As Integer, ByVal DegreesOfFreedomB As Integer) As Double

            ' In VB the / operator always returns Double, so DegreesOfFreedomA / 2 keeps the half:
            ' 5 / 2 is 2.5, not 2. The integer operator \ would change every exponent and Gamma
            ' argument in this function.
            Dim F1, F2 As Double
            F1 = System.Math.Pow(DegreesOfFreedomA, DegreesOfFreedomA / 2) * System.Math.Pow(DegreesOfFreedomB, DegreesOfFreedomB / 2)
            ' At X = 0, Math.Pow(0, DegreesOfFreedomA / 2 - 1) is 1 for A = 2, 0 for A above 2 and
            ' positive infinity for A = 1. The value at zero therefore depends on A.
            F1 = F1 * SpecialFunctions.Gamma((DegreesOfFreedomA + DegreesOfFreedomB) / 2) * System.Math.Pow(X, DegreesOfFreedomA / 2 - 1)
            F2 = SpecialFunctions.Gamma(DegreesOfFreedomA / 2) * SpecialFunctions.Gamma(DegreesOfFreedomB / 2)
            F2 = F2 * System.Math.Pow(X * DegreesOfFreedomA + DegreesOfFreedomB, (DegreesOfFreedomA + DegreesOfFreedomB) / 2)

            Return F1 / F2

        End Function

        '''<summary>
        '''Fisk PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function FiskPDF(ByVal X As Double,
                                       ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            ' Both lines use the same ratio z = (X - Location) / Scale. The result is (Shape /
            ' Scale) * z^(Shape - 1) / (1 + z^Shape)^2.
            F1 = Shape / Scale * Standard.Power((X - Location) / Scale, Shape - 1)
            F2 = System.Math.Pow(1 + Standard.Power((X - Location) / Scale, Shape), 2)

            Return F1 / F2

        End Function

        '''<summary>
        '''Folded Normal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function FoldedNormalPDF(ByVal X As Double,
                                               ByVal Location As Double, ByVal Scale As Double) As Double

            ' With Location = 0, Cosh(0) is 1 and the result reduces to Sqrt(2 / PI) / Scale *
            ' exp(-X^2 / (2 * Scale^2)). That is about 0.7979 at X = 0 for Scale 1.
            Dim F1, F2 As Double
            'Compute the multiplier
            F1 = 1 / Scale * System.Math.Sqrt(2 / System.Math.PI)
            'Compute the fraction
            F1 = F1 * System.Math.Cosh((Location * X) / System.Math.Pow(Scale, 2))

            'Compute the exponential component
            F2 = (System.Math.Pow(X, 2) + System.Math.Pow(Location, 2)) / System.Math.Pow(Scale, 2)
            F2 = -0.5 * F2

            ' Math.Cosh overflows to positive infinity once its argument passes about 710, while
            ' Math.Exp(F2) underflows to 0, and infinity times 0 is NaN. For example, Location 1,
            ' Scale 1 and X 800 return NaN.
            Return F1 * System.Math.Exp(F2)

        End Function

        '''<summary>
        '''Gamma PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GammaPDF(ByVal X As Double,
                                        ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            F1 = Standard.Power((X - Location) / Scale, Shape - 1)
            F2 = Scale * SpecialFunctions.Gamma(Shape)

            Dim E As Double = (Location - X) / Scale

            Return F1 / F2 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Generalized Gamma PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GeneralizedGammaPDF(ByVal X As Double,
                                                   ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            ' A Shape of 0 or below returns 0 without evaluating the formula. So does a NaN Shape,
            ' because the comparison is false.
            If Shape > 0 Then
                Dim F1, F2, E As Double
                F1 = Location * Shape
                ' Location multiplies X here and in the exponent. Math.Pow returns NaN for a
                ' negative base with a non-integer exponent, so a negative Location * X gives NaN
                ' unless the exponent is whole.
                F1 = F1 * System.Math.Pow(X * Location, Scale * Shape - 1)
                F2 = SpecialFunctions.Gamma(Scale)

                E = -System.Math.Pow(Location * X, Shape)

                ' With Location 1, Scale 1 and Shape 1, F1 is 1 and the result reduces to exp(-X)
                ' / Gamma(1).
                Return F1 / F2 * System.Math.Exp(E)
            End If

            Return 0.0#

        End Function

        '''<summary>
        '''Generalized Logistic PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GeneralizedLogisticPDF(ByVal X As Double,
                                                      ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            F1 = Shape / Scale * System.Math.Exp((Location - X) / Scale)
            F2 = System.Math.Pow(1 + System.Math.Exp((Location - X) / Scale), Shape + 1)
            Return F1 / F2

        End Function

        '''<summary>
        '''Geometric PDF
        '''
        '''X                 - (random variable)
        '''SuccessProbability - event success probability
        '''</summary>
        Public Shared Function GeometricPDF(ByVal X As Double, ByVal SuccessProbability As Double) As Double

            Dim F1 As Double
            ' X counts from 1: at X = 1 the exponent is 0, and each later X multiplies by another
            ' 1 - SuccessProbability.
            F1 = SuccessProbability * Standard.Power(1 - SuccessProbability, X - 1)

            Return F1

        End Function

        '''<summary>
        '''Gompertz PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function GompertzPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1 As Double
            ' F1 and E share the term exp((Location - X) / Scale). At X = Location that term is 1,
            ' so the result is e^-1 / Scale, about 0.3679 for Scale 1.
            F1 = 1 / Scale * System.Math.Exp((Location - X) / Scale)

            Dim E As Double = -System.Math.Exp((Location - X) / Scale)

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Half-Normal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HalfNormalPDF(ByVal X As Double,
                                             ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1 As Double
            ' At X = Location the result is Sqrt(2 / PI) / Scale, about 0.7979 for Scale 1. That
            ' is twice the normal peak for the same Scale.
            F1 = 1 / Scale * System.Math.Sqrt(2 / System.Math.PI)

            Dim E As Double = -0.5 * System.Math.Pow((X - Location) / Scale, 2)

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Hyperbolic Secant PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HyperbolicSecantPDF(ByVal X As Double,
                                                   ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F2 As Double
            ' F1 is the value at X = Location divided by SecH(0). The result is F1 times SecH of
            ' the standardized distance.
            F1 = 1 / (Scale * System.Math.PI)
            F2 = Standard.SecH((X - Location) / Scale)

            Return F1 * F2

        End Function

        '''<summary>
        '''Inverse Normal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function InverseNormalPDF(ByVal X As Double,
                                                ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, E As Double
            ' InverseNormalCV reports Location as the mean. X at or below 0 gives NaN. At X = 0
            ' the terms become infinity times 0, and for X below 0 Math.Sqrt receives a negative
            ' number. At X = Location the exponent is 0, so Location 1 and Scale 1 give about
            ' 0.3989.
            F1 = System.Math.Sqrt(Scale / (2 * System.Math.PI * System.Math.Pow(X, 3)))
            E = (-Scale / (2 * X)) * System.Math.Pow((X - Location) / Location, 2)

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Laplace PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LaplacePDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F2 As Double
            ' At X = Location the result is 1 / (2 * Scale), which is 0.5 for Scale 1. It falls by
            ' a factor of e for each Scale of distance on either side.
            F1 = 1 / (2 * Scale)
            F2 = -1 * (System.Math.Abs(X - Location) / Scale)

            Return F1 * System.Math.Exp(F2)

        End Function

        '''<summary>
        '''Logistic PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter (represents the mean, median, mode)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogisticPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F3 As Double
            F1 = 1 / Scale
            Dim F2 As Double

            ' The absolute distance gives the same value on both sides of Location, as the
            ' logistic density is symmetric, but Math.Exp(F2) then grows with distance. Past about
            ' 709.78 it overflows to infinity, and infinity divided by infinity squared is NaN. At
            ' X = Location the result is 0.25 / Scale.
            F2 = System.Math.Abs(X - Location) / Scale
            F3 = (F1 * System.Math.Exp(F2)) / System.Math.Pow(1 + System.Math.Exp(F2), 2)

            Return F3

        End Function

        '''<summary>
        '''LogNormal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter (the log of the mean has real value)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogNormalPDF(ByVal X As Double,
                                            ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, E As Double
            ' X must be positive. X = 0 gives infinity times 0, which is NaN, and for X below 0
            ' Math.Log returns NaN. With Location 0 and Scale 1, X = 1 gives 1 / Sqrt(2 * PI),
            ' about 0.3989.
            F1 = 1 / (X * Scale * System.Math.Sqrt(2 * System.Math.PI))
            E = (-0.5) * System.Math.Pow((System.Math.Log(X) - Location) / Scale, 2)

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Nakagami PDF
        '''
        '''X                 - (random variable)
        '''Scale             - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function NakagamiPDF(ByVal X As Double,
                                           ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As Double

            Dim F1, F2 As Double
            F1 = 2 * System.Math.Pow(DegreesOfFreedom, DegreesOfFreedom)
            F1 = F1 * System.Math.Pow((X - Location) / Scale, (2 * DegreesOfFreedom - 1))
            F2 = Scale * SpecialFunctions.Gamma(DegreesOfFreedom)

            Dim E As Double = (-DegreesOfFreedom * System.Math.Pow((X - Location) / Scale, 2))

            Return F1 / F2 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Normal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter (represents the mean/median/mod of the distribution)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function NormalPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F2, F3, F4, E As Double
            ' With Scale 1, F2 is about 0.3989, which is the result at X = Location, and the
            ' result one Scale away is about 0.2420. Scale = 0 returns NaN, because F2 is infinite
            ' while F3 is NaN or 0.
            Dim F1 = 2 * System.Math.PI * System.Math.Pow(Scale, 2)

            F2 = System.Math.Sqrt(F1)
            F2 = 1 / F2

            E = -0.5 * System.Math.Pow((X - Location) / Scale, 2)
            F3 = System.Math.Exp(E)

            F4 = F2 * F3

            Return F4

        End Function

        '''<summary>
        '''Pareto PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ParetoPDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F2 As Double
            ' Scale acts as the exponent and Location as the base of the numerator power: F1 =
            ' Scale * Location^Scale and F2 = 1 / X^(Scale + 1).
            F1 = Scale * Standard.Power(Location, Scale)
            F2 = 1 / Standard.Power(X, Scale + 1)

            Return F1 * F2

        End Function

        '''<summary>
        '''Poisson PDF
        '''
        '''X           - (random variable)
        '''Expectation - the expected value of X
        '''</summary>
        Public Shared Function PoissonPDF(ByVal X As Integer, ByVal Expectation As Double) As Double

            Dim F1, F2, F3 As Double
            Dim Ret As Double

            'Test the argument versus the limit
            'imposed by IEEE floating point numbers
            If X < 170 Then

                ' 170! is about 7.3E+306, the largest factorial a Double can hold, and 171!
                ' overflows. The test X < 170 sends 0 to 169 through this branch. Negative X also
                ' takes this branch.
                F1 = Standard.Power(Expectation, X) * System.Math.Exp(-Expectation)
                F2 = Standard.Factorial170(X)
                Ret = F1 / F2

                Return Ret
            End If

            ' X from 170 to 680 is handled here through Factorial681.
            If X < 681 Then
                F1 = Standard.Power(Expectation, X) * System.Math.Exp(-Expectation)
                F2 = Standard.Factorial681(X)

                Ret = F1 / F2
                Return Ret
            End If

            ' X of 681 or more returns 0 without evaluating either the power or a factorial.
            Return 0.0#

        End Function

        '''<summary>
        '''Rayleigh PDF
        '''
        '''X     - (random variable)
        '''Scale - scale parameter
        '''</summary>
        Public Shared Function RayleighPDF(ByVal X As Double, ByVal Scale As Double) As Double

            ' Rayleigh is computed as ChiPDF with Location 0 and two degrees of freedom. Any
            ' change to ChiPDF therefore changes this result, and RayleighCDF as well.
            Return ChiPDF(X, 0, Scale, 2)

        End Function

        '''<summary>
        '''Reciprocal PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ReciprocalPDF(ByVal X As Double,
                                             ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F2 As Double
            ' The result is the reciprocal of Log(Scale / Location) * X. A ratio Scale / Location
            ' of 0 makes Math.Log return minus infinity, and a negative ratio makes it return NaN.
            F1 = System.Math.Log(Scale / Location) * X
            ' F1 is 0 when X is 0 or when Scale equals Location. It is replaced by
            ' Double.MinValue, the most negative finite Double, so the result is a tiny negative
            ' number of about -5.6E-309 instead of an infinity. A NaN F1 compares unequal to 0 and
            ' passes through unchanged.
            If F1 = 0 Then F1 = Double.MinValue
            F2 = 1 / (F1)
            Return F2

        End Function

        '''<summary>
        '''Rectangular PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter (interval starting point)
        '''Scale    - scale parameter (interval ending point)
        '''</summary>
        Public Shared Function RectangularPDF(ByVal X As Double,
                                              ByVal Location As Double, ByVal Scale As Double) As Double

            ' Both bounds are strict, so X equal to Location or Scale returns 0. With Location 2
            ' and Scale 6, X = 3 gives 0.25 and X = 2 gives 0. If Scale is not above Location, no
            ' X passes the test. And evaluates both comparisons, which has no effect here because
            ' neither has side effects.
            If (Location < X And X < Scale) Then Return (1 / (Scale - Location))

            Return 0.0

        End Function

        '''<summary>
        '''Semicircular PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function SemicircularPDF(ByVal X As Double,
                                               ByVal Location As Double, ByVal Scale As Double) As Double

            Dim F1, F2, F3 As Double
            ' F1 is 1 - z^2 with z = (X - Location) / Scale. When |X - Location| exceeds Scale, F1
            ' is negative and Math.Sqrt returns NaN. At X = Location with Scale 1 the result is 2
            ' / PI, about 0.6366, and at X = Location ± Scale it is 0.
            F1 = 1 - System.Math.Pow((X - Location) / Scale, 2)
            F2 = 2 / (Scale * System.Math.PI)
            F3 = F2 * System.Math.Sqrt(F1)

            Return F3

        End Function

        '''<summary>
        '''StudentT PDF
        '''
        '''X                - (random variable)
        '''Location         - location parameter (represents the mean/median/mode of the distribution)
        '''Scale            - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function StudentTPDF(ByVal X As Double,
                                           ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Integer) As Double

            Dim F1, F2 As Double

            ' (DegreesOfFreedom + 1) / 2 uses /, which returns Double, so 4 degrees of freedom
            ' give Gamma(2.5) rather than Gamma(2).
            Dim F3 As Double = (SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2))

            F1 = Scale * System.Math.Sqrt(System.Math.PI * DegreesOfFreedom)
            F1 = F1 * SpecialFunctions.Gamma(DegreesOfFreedom / 2)

            F2 = System.Math.Pow((X - Location) / Scale, 2) / DegreesOfFreedom
            F2 = 1 + F2
            ' -1 * (DegreesOfFreedom + 1) / 2 evaluates left to right as (-(DegreesOfFreedom + 1))
            ' / 2 and yields a Double, for example -2.5 for 4 degrees of freedom.
            F2 = Standard.Power(F2, -1 * (DegreesOfFreedom + 1) / 2)

            Return F3 / F1 * F2

        End Function

        '''<summary>
        '''Triangular PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function TriangularPDF(ByVal X As Double,
                                             ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            ' Shape is the peak position. X below it uses the rising side, and X at or above it
            ' uses the falling side. Both sides give 2 / (Scale - Location) at X = Shape. For
            ' example, Location 0, Scale 4 and Shape 1 give 0.5 at X = 1 and 0.25 at X = 0.5. A
            ' Shape equal to Location or Scale leaves a zero denominator on that side.
            If X < Shape Then
                F1 = 2 * (X - Location)
                F2 = (Scale - Location) * (Shape - Location)
            Else
                F1 = 2 * (Scale - X)
                F2 = (Scale - Location) * (Scale - Shape)
            End If

            Return F1 / F2

        End Function

        '''<summary>
        '''Weinbull PDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function WeinbullPDF(ByVal X As Double, ByVal Location As Double,
                                           ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1 As Double
            ' With Shape 1, X = Location + Scale gives e^-1 / Scale, about 0.3679 for Scale 1. X
            ' below Location with a non-integer Shape - 1 gives NaN from Math.Pow.
            F1 = Shape / Scale * System.Math.Pow((X - Location) / Scale, Shape - 1)

            Dim E As Double = -System.Math.Pow((X - Location) / Scale, Shape)

            Return F1 * System.Math.Exp(E)

        End Function

        '''<summary>
        '''Bernoulli CDF
        '''
        '''X        - (random variable)
        '''NumberOfTrials - the number of independent trials (X=0 always holds)
        '''</summary>
        Public Shared Function BernoulliCDF(ByVal X As Integer, ByVal NumberOfTrials As Integer) As Double

            Return BernoulliPDF(X, NumberOfTrials) - BernoulliPDF(0, NumberOfTrials)

        End Function

        '''<summary>
        '''Beta CDF
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape1   - shape parameter 1
        '''Shape2   - shape parameter 2
        '''</summary>
        Public Shared Function BetaCDF(ByVal X As Double,
                                       ByVal Location As Double, ByVal Scale As Double,
                                       ByVal Shape1 As Double, ByVal Shape2 As Double) As Double

            ' X is mapped onto [0, 1] before the incomplete beta call: Location 2, Scale 6 and X 3
            ' give 0.25. Scale = Location divides by zero.
            Return SpecialFunctions.BetaIncomplete((X - Location) / (Scale - Location), Shape1, Shape2)

        End Function

        '''<summary>
        '''Bradford CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function BradfordCDF(ByVal X As Double, ByVal Location As Double,
                                           ByVal Scale As Double, ByVal Shape As Double) As Double

            Dim F1, F2 As Double
            ' The logarithm is Log(1) = 0 at X = Location and Log(Shape + 1) at X = Scale, so the
            ' ratio runs from 0 to 1. Location 0, Scale 1, Shape 1 and X 0.5 give Log(1.5) /
            ' Log(2), about 0.585. Shape = 0 returns NaN from 0 / 0.
            F1 = System.Math.Log(1 + Shape * (X - Location) / (Scale - Location))
            F2 = System.Math.Log(Shape + 1)

            Return F1 / F2

        End Function

        '''<summary>
        '''Burr CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function BurrCDF(ByVal X As Double,
                                       ByVal Location As Double, ByVal Scale As Double,
                                       ByVal Shape1 As Double, ByVal Shape2 As Double) As Double

            Return Standard.Power(1 + Standard.Power((X - Location) / Scale, -Shape1), -Shape2)

        End Function

        '''<summary>
        '''Binomial CDF
        '''
        '''X               - (random variable)
        '''NumberOfTrials  - the number of independent trials
        '''TargetSuccesses - the number of event successes
        '''</summary>
        Public Shared Function BinomialCDF(ByVal X As Long, ByVal NumberOfTrials As Double, ByVal TargetSuccesses As Integer) As Double

            Return BinomialPDF(X, NumberOfTrials, TargetSuccesses) - BinomialPDF(0, NumberOfTrials, TargetSuccesses)

        End Function

        '''<summary>
        '''Cauchy CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function CauchyCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return 0.5 + System.Math.Atan((X - Location) / Scale) / System.Math.PI

        End Function

        '''<summary>
        '''Chi CDF
        '''
        '''X                - (random variable)
        '''Location         - the location parameter
        '''Scale            - the scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function ChiCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As Double

            ' In VB 1 / 2 is 0.5, not 0, because / always performs floating division. The first
            ' argument is half the squared standardized distance, which is 2 for X two Scales from
            ' Location. The second argument is half the degrees of freedom.
            Return SpecialFunctions.GammaIncomplete(1 / 2 * Standard.Power((X - Location) / Scale, 2), DegreesOfFreedom / 2)

        End Function

        '''<summary>
        '''Cosine CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''</summary>
        Public Shared Function CosineCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

        End Function

        '''<summary>
        '''Double Gamma CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''Shape    - the shape parameter
        '''</summary>
        Public Shared Function DoubleGammaCDF(ByVal X As Double, ByVal Location As Double,
                                              ByVal Scale As Double, ByVal Shape As Double) As Double

        End Function

        '''<summary>
        '''Double Weinbull CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''Shape    - the shape parameter
        '''</summary>
        Public Shared Function DoubleWeinbullCDF(ByVal X As Double, ByVal Location As Double,
                                                 ByVal Scale As Double, ByVal Shape As Integer) As Double

            Return DoubleWeinbullPDF(X, Location, Scale, Shape) - DoubleWeinbullPDF(0, Location, Scale, Shape)

        End Function

        Public Shared Function ExtremeLBCDF(ByVal X As Double,
                                            ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Return ExtremeLBPDF(X, Location, Scale, Shape) - ExtremeLBPDF(0, Location, Scale, Shape)

        End Function

        '''<summary>
        '''Extreme Value CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''</summary>
        Public Shared Function ExtremeValueCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return ExtremeValuePDF(X, Location, Scale) - ExtremeValuePDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Exponential CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''</summary>
        Public Shared Function ExponentialCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return ExponentialPDF(X, Location, Scale) - ExponentialPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''F CDF
        '''
        '''X                  - (random variable)
        '''DegreesOfFreedomA  - the number of degrees of freedom A
        '''DegreesOfFreedomB  - the number of degrees of freedom B
        '''</summary>
        Public Shared Function FCDF(ByVal X As Double, ByVal DegreesOfFreedomA As Integer, ByVal DegreesOfFreedomB As Integer) As Double

            Return FPDF(X, DegreesOfFreedomA, DegreesOfFreedomB) - FPDF(0, DegreesOfFreedomA, DegreesOfFreedomB)

        End Function

        '''<summary>
        '''Fisk CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''Shape    - the shape parameter
        '''</summary>
        Public Shared Function FiskCDF(ByVal X As Double, ByVal Location As Double,
                                       ByVal Scale As Double, ByVal Shape As Double) As Double

            Return FiskPDF(X, Location, Scale, Shape) - FiskPDF(0, Location, Scale, Shape)

        End Function

        '''<summary>
        '''Folded Normal CDF
        '''
        '''X        - (random variable)
        '''Location - the location parameter
        '''Scale    - the scale parameter
        '''</summary>
        Public Shared Function FoldedNormalCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return FoldedNormalPDF(X, Location, Scale) - FoldedNormalPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Gamma CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GammaCDF(ByVal X As Double,
                                        ByVal Location As Double, ByVal Scale As Double,
                                        ByVal Shape As Double) As Double

            ' Only the standardized distance reaches GammaIncomplete: Location 1, Scale 2 and X 5
            ' pass 2, with Shape unchanged.
            Return SpecialFunctions.GammaIncomplete((X - Location) / Scale, Shape)

        End Function

        '''<summary>
        '''Generalized Gamma CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GeneralizedGammaCDF(ByVal X As Double,
                                                   ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            ' A positive Shape uses (Location * X)^Shape directly: Location 0.5, X 4 and Shape 2
            ' pass 4, with Scale as the second argument.
            If Shape > 0 Then
                Return SpecialFunctions.GammaIncomplete(System.Math.Pow(Location * X, Shape), Scale)
            End If

            ' A negative Shape takes the complement of the same call, with Math.Pow producing a
            ' reciprocal: Location 0.5, X 4 and Shape -1 pass 0.5.
            If Shape < 0 Then
                Return 1.0# - SpecialFunctions.GammaIncomplete(System.Math.Pow(Location * X, Shape), Scale)
            End If

            ' Only a Shape of exactly 0, or NaN, reaches this line.
            Return 0.0#

        End Function

        '''<summary>
        '''Generalized Logistic CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GeneralizedLogisticCDF(ByVal X As Double,
                                                      ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Return GeneralizedLogisticPDF(X, Location, Scale, Shape) - GeneralizedLogisticPDF(0, Location, Scale, Shape)

        End Function

        '''<summary>
        '''Geometric CDF
        '''
        ''' X                 - (random variable)
        ''' SuccessProbability - event success probability
        '''</summary>
        Public Shared Function GeometricCDF(ByVal X As Double, ByVal SuccessProbability As Double) As Double

            Return GeometricPDF(X, SuccessProbability) - GeometricPDF(0, SuccessProbability)

        End Function

        '''<summary>
        '''Gompertz CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function GompertzCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return GompertzPDF(X, Location, Scale) - GompertzPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Half Normal CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HalfNormalCDF(ByVal X As Double,
                                             ByVal Location As Double, ByVal Scale As Double) As Double

            Return HalfNormalPDF(X, Location, Scale) - HalfNormalPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Hyperbolic Secant CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HyperbolicSecantCDF(ByVal X As Double,
                                                   ByVal Location As Double, ByVal Scale As Double) As Double

            Return HyperbolicSecantPDF(X, Location, Scale) - HyperbolicSecantPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Inverse Normal CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function InverseNormalCDF(ByVal X As Double,
                                                ByVal Location As Double, ByVal Scale As Double) As Double

            Return InverseNormalPDF(X, Location, Scale) - InverseNormalPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Laplace CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LaplaceCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return LaplacePDF(X, Location, Scale) - LaplacePDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Logistic CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogisticCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return LogisticPDF(X, Location, Scale) - LogisticPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''LogNormal CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogNormalCDF(ByVal X As Double,
                                            ByVal Location As Double, ByVal Scale As Double) As Double

            Return LogNormalPDF(X, Location, Scale) - LogNormalPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Nakagami CDF
        '''
        '''X                 - (random variable)
        '''Location          - location parameter
        '''Scale             - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function NakagamiCDF(ByVal X As Double,
                                           ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As Double

            Return NakagamiPDF(X, Location, Scale, DegreesOfFreedom) - NakagamiPDF(0, Location, Scale, DegreesOfFreedom)

        End Function

        '''<summary>
        '''Normal CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function NormalCDF(ByVal X As Double,
                                         ByVal Location As Double, ByVal Scale As Double) As Double

            ' X is standardized before the call: Location 10, Scale 2 and X 13 pass 1.5.
            Return SpecialFunctions.StdNormalCDF((X - Location) / Scale)

        End Function

        '''<summary>
        '''Pareto CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ParetoCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double) As Double

            Return ParetoPDF(X, Location, Scale) - ParetoPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Poisson CDF
        '''
        '''X           - (random variable)
        '''Expectation - the expected value of X
        '''</summary>
        Public Shared Function PoissonCDF(ByVal X As Integer, ByVal Expectation As Double) As Double

            Return PoissonPDF(X, Expectation) - PoissonPDF(0, Expectation)

        End Function

        '''<summary>
        '''Rayleigh CDF
        '''
        '''X     - (random variable)
        '''Scale - scale parameter
        '''</summary>
        Public Shared Function RayleighCDF(ByVal X As Double, ByVal Scale As Double) As Double

            Return ChiPDF(X, 0, Scale, 2) - ChiPDF(0, 0, Scale, 2)

        End Function

        '''<summary>
        '''Reciprocal CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ReciprocalCDF(ByVal X As Double,
                                             ByVal Location As Double, ByVal Scale As Double) As Double

            Return ReciprocalPDF(X, Location, Scale) - ReciprocalPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Rectangular CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter (interval starting point)
        '''Scale    - scale parameter (interval ending point)
        '''</summary>
        Public Shared Function RectangularCDF(ByVal X As Double,
                                              ByVal Location As Double, ByVal Scale As Double) As Double

            Return RectangularPDF(X, Location, Scale) - RectangularPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''Semicircular CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function SemicircularCDF(ByVal X As Double,
                                               ByVal Location As Double, ByVal Scale As Double) As Double

            Return SemicircularPDF(X, Location, Scale) - SemicircularPDF(0, Location, Scale)

        End Function

        '''<summary>
        '''StudentT CDF
        '''
        '''X                - (random variable)
        '''Location         - location parameter
        '''Scale            - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function StudentTCDF(ByVal X As Double,
                                           ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Integer) As Double

            Return StudentTPDF(X, Location, Scale, DegreesOfFreedom) - StudentTPDF(0, Location, Scale, DegreesOfFreedom)

        End Function

        '''<summary>
        '''Triangular CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function TriangularCDF(ByVal X As Double, ByVal Location As Double,
                                             ByVal Scale As Double, ByVal Shape As Double) As Double

            Return TriangularPDF(X, Location, Scale, Shape) - TriangularPDF(0, Location, Scale, Shape)

        End Function

        '''<summary>
        '''Weinbull CDF
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function WeinbullCDF(ByVal X As Double, ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As Double

            Return WeinbullPDF(X, Location, Scale, Shape) - WeinbullPDF(0, Location, Scale, Shape)

        End Function

        '''<summary>
        '''Bernoulli characteristic values
        '''
        '''NumberOfTrials - the number of trials
        '''</summary>
        Public Shared Function BernoulliCV(ByVal NumberOfTrials As Integer) As DistributionCharacteristicValues
            BernoulliCV.Mean = NumberOfTrials
            BernoulliCV.Median = Double.NaN
            BernoulliCV.Mod = 2 * NumberOfTrials
            BernoulliCV.Variance = 0
            BernoulliCV.Kurtosis = Double.NaN
            BernoulliCV.Skew = Double.NaN
            BernoulliCV.Quartile1 = Double.NaN
            BernoulliCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Beta characteristic values
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape1   - shape parameter 1
        '''Shape2   - shape parameter 2
        '''</summary>
        Public Shared Function BetaCV(ByVal Location As Double, ByVal Scale As Double,
                                      ByVal Shape1 As Double, ByVal Shape2 As Double) As DistributionCharacteristicValues

            Dim F1, F2 As Double
            BetaCV.Mean = (Location * Shape2 + Scale * Shape1) / (Shape1 + Shape2)

            BetaCV.Median = Double.NaN

            ' The guard covers Shape1 = Shape2 = 1, where Shape1 + Shape2 - 2 is 0 and the density
            ' is flat with no single mode. For example, Location 0, Scale 1, Shape1 2 and Shape2 3
            ' give a mode of 1 / 3.
            If Shape1 = Shape2 And Shape1 = 1 Then
                BetaCV.Mod = Double.NaN
            Else
                BetaCV.Mod = (Location * (Shape2 - 1) + Scale * (Shape1 - 1)) / (Shape1 + Shape2 - 2)
            End If

            BetaCV.Variance = Scale * Shape1 * System.Math.Pow(Scale - Location, 2) / ((Shape1 + Shape2 + 1) * System.Math.Pow(Shape1 + Shape2, 2))
            F1 = (System.Math.Pow(Shape1, 2) * (Shape2 + 2) + 2 * System.Math.Pow(Shape2, 2) + Shape1 * Shape2 * (Shape2 - 2)) * (Shape1 + Shape2 + 1)
            F2 = Shape1 * Shape2 * (Shape1 + Shape2 + 2) * (Shape1 + Shape2 + 3)
            BetaCV.Kurtosis = 3 * (F1 / F2 - 1)

            F1 = Standard.Power(Shape1 * Shape2 / ((Shape1 + Shape2 + 1) * System.Math.Pow(Shape1 + Shape2, 2)), 1.5)
            BetaCV.Skew = 2 * Shape1 * Shape2 * (Shape2 - Shape1) / (System.Math.Pow(Shape1 + Shape2, 3) * (Shape1 + Shape2 + 1) * (Shape1 + Shape2 + 2) * F1)

            BetaCV.Quartile1 = Double.NaN
            BetaCV.Quartile3 = Double.NaN

        End Function

        '''<summary>
        '''Binomial characteristic values
        '''
        '''NumberOfTrials  - number of independent trials with success probability p
        '''TargetSuccesses - number of desired event successes
        '''</summary>
        Public Shared Function BinomialCV(ByVal NumberOfTrials As Double, ByVal TargetSuccesses As Long) As DistributionCharacteristicValues
            BinomialCV.Mean = NumberOfTrials * TargetSuccesses
            BinomialCV.Median = Double.NaN
            ' CInt rounds to the nearest whole number with ties to even. NumberOfTrials 0.5 with
            ' TargetSuccesses 4 gives 2.5, stored as 2, while 0.5 with 6 gives 3.5, stored as 4.
            BinomialCV.Mod = CInt(NumberOfTrials * (TargetSuccesses + 1)) 'value is either this or NumberOfTrials * TargetSuccesses - 1
            BinomialCV.Variance = NumberOfTrials * (1 - NumberOfTrials) * TargetSuccesses
            BinomialCV.Kurtosis = Double.NaN
            BinomialCV.Skew = Double.NaN
            BinomialCV.Quartile1 = Double.NaN
            BinomialCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Bradford characteristic values
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function BradfordCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues

            ' F1 holds Log(Shape + 1) for the whole function. F2 and F3 are reused as scratch for
            ' each statistic in turn, so every block must set both before reading them. Shape = 0
            ' makes F1 zero, which turns most results into NaN or infinity.
            Dim F1, F2, F3 As Double

            F1 = System.Math.Log(Shape + 1)
            F2 = Shape * (Scale - Location) + F1 * (Location * (Shape + 1) - Scale)
            F3 = F1 * Shape
            ' For example, Location 0, Scale 1 and Shape 1 give a mean of about 0.4427.
            BradfordCV.Mean = F2 / F3
            F2 = Location * (Shape + 1) - Scale + ((Scale - Location) * System.Math.Sqrt(Shape + 1))
            ' The same example gives a median of about 0.4142.
            BradfordCV.Median = F2 / Shape
            ' For a positive Shape, BradfordPDF decreases as X grows, so its largest value is at
            ' Location.
            BradfordCV.Mod = Location

            ' The same example gives a variance of about 0.0826.
            F2 = System.Math.Pow(Scale - Location, 2) * (Shape * (F1 - 2) + 2 * F1)
            F3 = 2 * System.Math.Pow(F1, 2) * Shape
            BradfordCV.Variance = F2 / F3

            F2 = System.Math.Pow(Shape, 3) * (F1 - 3) * (F1 * (3 * F1 - 16 + 24))
            F2 = F2 + 12 * F1 * System.Math.Pow(Shape, 2) * (Shape - 4) * (Shape - 3)
            F2 = F2 + 6 * Shape * System.Math.Pow(F1, 2) * (3 * F1 - 14) + 12 * System.Math.Pow(F1, 3)
            F3 = 3 * Shape * System.Math.Sqrt(Shape * (F1 - 2) + 2 * F1)
            BradfordCV.Kurtosis = F2 / F3

            F2 = System.Math.Sqrt(2) * (12 * System.Math.Pow(Shape, 2) - 9 * F1 * Shape * (Shape + 2) + 2 * F1 * (Shape * (Shape + 3) + 3))
            F3 = System.Math.Sqrt(Shape * (Shape * (F1 - 2) + 2 * F1)) * (3 * Shape * (F1 - 2) + 6 * F1)
            BradfordCV.Skew = F2 / F3

            ' The quartiles share the median's form, with (Shape + 1) raised to 0.25 and 0.75
            ' instead of 0.5. For Location 0, Scale 1 and Shape 1 they are about 0.1892 and
            ' 0.6818.
            F2 = Location * (Shape + 1) - Scale + ((Scale - Location) * Standard.Power(Shape + 1, 0.25))
            BradfordCV.Quartile1 = F2 / Shape
            F2 = Location * (Shape + 1) - Scale + ((Scale - Location) * Standard.Power(Shape + 1, 0.75))
            BradfordCV.Quartile3 = F2 / Shape

        End Function
        '''<summary>
        '''Burr characteristic values
        '''
        '''X        - (random variable) as expected lies between the Location and Scale parameters
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape1   - shape parameter 1
        '''Shape2   - shape parameter 2
        '''</summary>
        Public Shared Function BurrCV(ByVal Location As Double, ByVal Scale As Double,
                                      ByVal Shape1 As Double, ByVal Shape2 As Double) As DistributionCharacteristicValues
            BurrCV.Mean = 0
            BurrCV.Median = 0
            BurrCV.Mod = 0
            BurrCV.Variance = 0
            BurrCV.Kurtosis = 0
            BurrCV.Skew = 0
            BurrCV.Quartile1 = 0
            BurrCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Cauchy characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function CauchyCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ' Each CV function fills its result by assigning members through its own name, the
            ' implicit return variable, so it has no Return statement. Mean and variance are NaN
            ' because the Cauchy distribution has neither. Median and mode are Location.
            CauchyCV.Mean = Double.NaN
            CauchyCV.Median = Location
            CauchyCV.Mod = Location
            CauchyCV.Variance = Double.NaN
            CauchyCV.Kurtosis = Double.NaN
            CauchyCV.Skew = Double.NaN
            ' The quartiles lie one Scale on either side of Location, for example -2 and 2 for
            ' Location 0 and Scale 2.
            CauchyCV.Quartile1 = Location - Scale
            CauchyCV.Quartile3 = Location + Scale
        End Function

        '''<summary>
        '''Chi characteristic values
        '''
        '''X                - (random variable)
        '''Location         - location parameter
        '''Scale            - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function ChiCV(ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As DistributionCharacteristicValues

            Dim F1, F2 As Double
            F1 = System.Math.Sqrt(2) * Scale * SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2)
            F2 = SpecialFunctions.Gamma(DegreesOfFreedom / 2)
            ' / keeps fractional Gamma arguments, so an odd number of degrees of freedom yields
            ' halves.
            ChiCV.Mean = Location + (F1 / F2)
            ChiCV.Median = Double.NaN
            ' DegreesOfFreedom below 1 makes Math.Sqrt return NaN. Three degrees of freedom give
            ' Location + Scale * Sqrt(2).
            ChiCV.Mod = Location + Scale * System.Math.Sqrt(DegreesOfFreedom - 1)

            F1 = 2 * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 2)
            F2 = System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 2)
            ChiCV.Variance = System.Math.Pow(Scale, 2) * (DegreesOfFreedom - (F1 / F2))

            F1 = 2 * DegreesOfFreedom * (1 - DegreesOfFreedom) * System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 4)
            F1 = F1 + 24 * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 4)
            F1 = F1 + 8 * (2 * DegreesOfFreedom - 1) * System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 2) * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 2)

            F2 = DegreesOfFreedom * SpecialFunctions.Gamma(DegreesOfFreedom / 2) - (2 * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 2))
            F2 = System.Math.Pow(F2, 2)
            ChiCV.Kurtosis = F1 / F2

            F1 = 4 * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 3)
            F1 = F1 + System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 2) * ((2 * SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2)) - (3 * DegreesOfFreedom * SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2)))
            F1 = System.Math.Sqrt(2) * F1

            F2 = (2 * System.Math.Pow(SpecialFunctions.Gamma((DegreesOfFreedom + 1) / 2), 2)) / System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 2)
            F2 = DegreesOfFreedom - F2
            F2 = System.Math.Pow(SpecialFunctions.Gamma(DegreesOfFreedom / 2), 3) * Standard.Power(F2, 1.5)

            ChiCV.Skew = F1 / F2

            ChiCV.Quartile1 = Double.NaN
            ChiCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Cosine characteristic values
        '''
        '''X        - (random variable) as expected lies within [Location - PI * Scale/2, Location + PI * Scale/2]
        '''Location - location parameter (represents the mean, median, mod of the distribution)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function CosineCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            CosineCV.Mean = Location
            CosineCV.Median = Location
            CosineCV.Mod = Location
            ' For Scale 1 the variance is PI^2 / 3 - 2, about 1.2899.
            CosineCV.Variance = (System.Math.PI ^ 2 / 3 - 2) * System.Math.Pow(Scale, 2)
            ' Kurtosis and the quartile multipliers are fixed because this family has no shape
            ' parameter; Location and Scale only shift and stretch them.
            CosineCV.Kurtosis = -0.5938
            CosineCV.Skew = 0
            CosineCV.Quartile1 = Location - 0.8317 * Scale
            CosineCV.Quartile3 = Location + 0.8317 * Scale
        End Function

        '''<summary>
        '''Double Gamma characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function DoubleGammaCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            DoubleGammaCV.Mean = Location
            DoubleGammaCV.Median = Location
            DoubleGammaCV.Mod = Double.NaN
            ' Shape 2 and Scale 1 give a variance of 6.
            DoubleGammaCV.Variance = (Shape * (Shape + 1)) * System.Math.Pow(Scale, 2)
            DoubleGammaCV.Kurtosis = Double.NaN
            DoubleGammaCV.Skew = 0
            DoubleGammaCV.Quartile1 = Double.NaN
            DoubleGammaCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Double Weinbull characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function DoubleWeinbullCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            DoubleWeinbullCV.Mean = Location
            DoubleWeinbullCV.Median = Location
            DoubleWeinbullCV.Mod = Double.NaN
            ' (Shape + 2) / Shape is 2 for Shape 2. A Shape of 0 passes positive infinity as the
            ' Gamma argument, since Double division does not throw.
            DoubleWeinbullCV.Variance = (SpecialFunctions.Gamma((Shape + 2) / Shape)) * (System.Math.Pow(Scale, 2))
            DoubleWeinbullCV.Kurtosis = Double.NaN
            DoubleWeinbullCV.Skew = 0
            DoubleWeinbullCV.Quartile1 = Double.NaN
            DoubleWeinbullCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Extreme LB characteristic values
        '''
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function ExtremeLBCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            ExtremeLBCV.Mean = 0
            ExtremeLBCV.Median = 0
            ExtremeLBCV.Mod = 0
            ExtremeLBCV.Variance = 0
            ExtremeLBCV.Kurtosis = 0
            ExtremeLBCV.Skew = 0
            ExtremeLBCV.Quartile1 = 0
            ExtremeLBCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Extreme Value characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ExtremeValueCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ExtremeValueCV.Mean = 0
            ExtremeValueCV.Median = 0
            ExtremeValueCV.Mod = 0
            ExtremeValueCV.Variance = 0
            ExtremeValueCV.Kurtosis = 0
            ExtremeValueCV.Skew = 0
            ExtremeValueCV.Quartile1 = 0
            ExtremeValueCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Exponential characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ExponentialCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ' The mean, median and both quartiles are Location plus a multiple of Scale. For Scale
            ' 1 the multiples are 1, about 0.6931, about 0.2877 and about 1.3863.
            ExponentialCV.Mean = Location + Scale
            ExponentialCV.Median = Location + (Scale * System.Math.Log(2))
            ExponentialCV.Mod = Location
            ExponentialCV.Variance = System.Math.Pow(Scale, 2)
            ' Kurtosis 6 and skew 2 hold for every Location and Scale.
            ExponentialCV.Kurtosis = 6
            ExponentialCV.Skew = 2
            ExponentialCV.Quartile1 = Location + Scale * System.Math.Log(4 / 3)
            ExponentialCV.Quartile3 = Location + Scale * System.Math.Log(4)
        End Function

        '''<summary>
        '''F characteristic values
        '''
        '''DegreesOfFreedomA  - the number of degrees of freedom A
        '''DegreesOfFreedomB  - nummber of degrees of freedom B
        '''</summary>
        Public Shared Function FCV(ByVal DegreesOfFreedomA As Integer, ByVal DegreesOfFreedomB As Integer) As DistributionCharacteristicValues
            FCV.Mean = 0
            FCV.Median = 0
            FCV.Mod = 0
            FCV.Variance = 0
            FCV.Kurtosis = 0
            FCV.Skew = 0
            FCV.Quartile1 = 0
            FCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Fisk characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function FiskCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            FiskCV.Mean = 0
            FiskCV.Median = 0
            FiskCV.Mod = 0
            FiskCV.Variance = 0
            FiskCV.Kurtosis = 0
            FiskCV.Skew = 0
            FiskCV.Quartile1 = 0
            FiskCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Folded Normal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function FoldedNormalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            FoldedNormalCV.Mean = 0
            FoldedNormalCV.Median = 0
            FoldedNormalCV.Mod = 0
            FoldedNormalCV.Variance = 0
            FoldedNormalCV.Kurtosis = 0
            FoldedNormalCV.Skew = 0
            FoldedNormalCV.Quartile1 = 0
            FoldedNormalCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Gamma characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GammaCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            ' For example, Location 0, Scale 2 and Shape 4 give mean 8, mode 6, variance 16,
            ' kurtosis 1.5 and skew 1. Shape 0 makes kurtosis and skew positive infinity.
            GammaCV.Mean = Location + Scale * Shape
            GammaCV.Median = Double.NaN
            GammaCV.Mod = Location + Scale * (Shape - 1)
            GammaCV.Variance = System.Math.Pow(Scale, 2) * Shape
            GammaCV.Kurtosis = 6 / Shape
            GammaCV.Skew = 2 / System.Math.Sqrt(Shape)
            GammaCV.Quartile1 = Double.NaN
            GammaCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Generalized Logistic characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function GeneralizedLogisticCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            GeneralizedLogisticCV.Mean = 0
            GeneralizedLogisticCV.Median = 0
            GeneralizedLogisticCV.Mod = 0
            GeneralizedLogisticCV.Variance = 0
            GeneralizedLogisticCV.Kurtosis = 0
            GeneralizedLogisticCV.Skew = 0
            GeneralizedLogisticCV.Quartile1 = 0
            GeneralizedLogisticCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Geometric characteristic values
        '''
        '''NumberOfTrials - independent trials with success probability p
        '''</summary>
        Public Shared Function GeometricCV(ByVal NumberOfTrials As Double) As DistributionCharacteristicValues
            GeometricCV.Mean = 1 / NumberOfTrials
            GeometricCV.Median = (1 - NumberOfTrials) / System.Math.Pow(NumberOfTrials, 2)
            GeometricCV.Mod = 1
            GeometricCV.Variance = Double.NaN
            GeometricCV.Kurtosis = Double.NaN
            GeometricCV.Skew = Double.NaN
            GeometricCV.Quartile1 = Double.NaN
            GeometricCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Gompertz characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function GompertzCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            GompertzCV.Mean = 0
            GompertzCV.Median = 0
            GompertzCV.Mod = 0
            GompertzCV.Variance = 0
            GompertzCV.Kurtosis = 0
            GompertzCV.Skew = 0
            GompertzCV.Quartile1 = 0
            GompertzCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Half Normal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HalfNormalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            HalfNormalCV.Mean = Location + Scale * System.Math.Sqrt(2 / System.Math.PI)
            HalfNormalCV.Median = Location + 0.6745 * Scale
            HalfNormalCV.Mod = Location
            HalfNormalCV.Variance = System.Math.Pow(Scale, 2) * (1 - 2 / System.Math.PI)
            HalfNormalCV.Kurtosis = 0.8692
            HalfNormalCV.Skew = 0.9953
            HalfNormalCV.Quartile1 = Location + 0.3186 * Scale
            HalfNormalCV.Quartile3 = Location + 1.15 * Scale
        End Function

        '''<summary>
        '''Hyperbolic Secant characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function HyperbolicSecantCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            HyperbolicSecantCV.Mean = Location
            HyperbolicSecantCV.Median = Location
            HyperbolicSecantCV.Mod = Location
            HyperbolicSecantCV.Variance = (System.Math.PI ^ 2 * Scale ^ 2) / 4
            HyperbolicSecantCV.Kurtosis = 2
            HyperbolicSecantCV.Skew = 0
            ' Log(1 + Sqrt(2)) is about 0.8814, so with Scale 1 the quartiles lie about 0.8814 on
            ' either side of Location.
            HyperbolicSecantCV.Quartile1 = Location - Scale * System.Math.Log(1 + System.Math.Sqrt(2))
            HyperbolicSecantCV.Quartile3 = Location + Scale * System.Math.Log(1 + System.Math.Sqrt(2))
        End Function

        '''<summary>
        '''Inverse Normal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function InverseNormalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            InverseNormalCV.Mean = Location
            InverseNormalCV.Median = Double.NaN
            ' Location 1 and Scale 1 give a mode of (Sqrt(13) - 3) / 2, about 0.3028, with
            ' variance 1, kurtosis 15 and skew 3. Scale 0 divides by zero in the mode, variance,
            ' kurtosis and skew.
            InverseNormalCV.Mod = (Location / (2 * Scale)) * (System.Math.Sqrt(9 * System.Math.Pow(Location, 2) + 4 * System.Math.Pow(Scale, 2)) - 3 * Location)
            InverseNormalCV.Variance = System.Math.Pow(Location, 3) / Scale
            InverseNormalCV.Kurtosis = 15 * (Location / Scale)
            InverseNormalCV.Skew = 3 * System.Math.Sqrt(Location / Scale)
            InverseNormalCV.Quartile1 = Double.NaN
            InverseNormalCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Laplace characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LaplaceCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            LaplaceCV.Mean = Location
            LaplaceCV.Median = Location
            LaplaceCV.Mod = Location
            LaplaceCV.Variance = 2 * System.Math.Pow(Scale, 2)
            LaplaceCV.Kurtosis = 3
            LaplaceCV.Skew = 0
            ' For Scale 1 the quartiles lie Log(2), about 0.6931, on either side of Location.
            LaplaceCV.Quartile1 = Location - Scale * System.Math.Log(2)
            LaplaceCV.Quartile3 = Location + Scale * System.Math.Log(2)
        End Function

        '''<summary>
        '''Logistic characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter (represents the mean, median, mode)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogisticCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            LogisticCV.Mean = Location
            LogisticCV.Median = Location
            LogisticCV.Mod = Location
            ' For Scale 1 the variance is PI^2 / 3, about 3.2899, and the quartiles lie Log(3),
            ' about 1.0986, on either side of Location.
            LogisticCV.Variance = System.Math.Pow(Scale * System.Math.PI, 2) / 3
            LogisticCV.Kurtosis = 1.2
            LogisticCV.Skew = 0
            LogisticCV.Quartile1 = Location - Scale * System.Math.Log(3)
            LogisticCV.Quartile3 = Location + Scale * System.Math.Log(3)
        End Function

        '''<summary>
        '''LogNormal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter (the log of the mean has real value)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function LogNormalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ' Location and Scale are the mean and standard deviation of Log(X), not of X. Location
            ' 0 and Scale 1 give a mean of about 1.6487, a median of 1, a mode of about 0.3679 and
            ' a variance of about 4.6708.
            LogNormalCV.Mean = System.Math.Exp(Location + System.Math.Pow(Scale, 2) / 2)
            LogNormalCV.Median = System.Math.Exp(Location)
            LogNormalCV.Mod = System.Math.Exp(Location - System.Math.Pow(Scale, 2))
            LogNormalCV.Variance = System.Math.Exp(2 * Location + System.Math.Pow(Scale, 2)) * (System.Math.Exp(System.Math.Pow(Scale, 2)) - 1)
            'The Kurtosis and the skew depend on the location and scale parameters
            If (Location = 0) And (Scale = 1) Then
                ' These constants apply only when Location is exactly 0 and Scale is exactly 1.
                ' The equality test is exact, so values that differ by rounding error take the NaN
                ' branch.
                LogNormalCV.Kurtosis = 110.94
                LogNormalCV.Skew = 6.1849
            Else
                LogNormalCV.Kurtosis = Double.NaN
                LogNormalCV.Skew = Double.NaN
            End If
            LogNormalCV.Quartile1 = System.Math.Exp(Location - 0.6745 * Scale)
            LogNormalCV.Quartile3 = System.Math.Exp(Location + 0.6745 * Scale)
        End Function

        '''<summary>
        '''Nakagami characteristic values
        '''
        '''X                 - (random variable)
        '''Location          - location parameter
        '''Scale             - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function NakagamiCV(ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Double) As DistributionCharacteristicValues
            NakagamiCV.Mean = 0
            NakagamiCV.Median = 0
            NakagamiCV.Mod = 0
            NakagamiCV.Variance = 0
            NakagamiCV.Kurtosis = 0
            NakagamiCV.Skew = 0
            NakagamiCV.Quartile1 = 0
            NakagamiCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Normal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter (represents the mean/median/mod of the distribution)
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function NormalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            NormalCV.Mean = Location
            NormalCV.Median = Location
            NormalCV.Mod = Location
            NormalCV.Variance = System.Math.Pow(Scale, 2)
            ' Kurtosis is reported as excess kurtosis, which is why the normal family gives 0. The
            ' fixed values in ExponentialCV and LaplaceCV follow the same convention.
            NormalCV.Kurtosis = 0
            NormalCV.Skew = 0
            NormalCV.Quartile1 = Location - 0.6745 * Scale
            NormalCV.Quartile3 = Location + 0.6745 * Scale
        End Function

        '''<summary>
        '''Pareto characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ParetoCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ParetoCV.Mean = 0
            ParetoCV.Median = 0
            ParetoCV.Mod = 0
            ParetoCV.Variance = 0
            ParetoCV.Kurtosis = 0
            ParetoCV.Skew = 0
            ParetoCV.Quartile1 = 0
            ParetoCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Poisson characteristic values
        '''
        '''X           - (random variable)
        '''Expectation - the expected value of X
        '''</summary>
        Public Shared Function PoissonCV(ByVal Expectation As Double) As DistributionCharacteristicValues
            ' Mean and variance are both Expectation; the remaining values are left as NaN.
            PoissonCV.Mean = Expectation
            PoissonCV.Median = Double.NaN
            PoissonCV.Mod = Double.NaN
            PoissonCV.Variance = Expectation
            PoissonCV.Kurtosis = Double.NaN
            PoissonCV.Skew = Double.NaN
            PoissonCV.Quartile1 = Double.NaN
            PoissonCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Rayleigh characteristic values
        '''
        '''X     - (random variable)
        '''Scale - scale parameter
        '''</summary>
        Public Shared Function RayleighCV(ByVal Scale As Double) As DistributionCharacteristicValues

            ' This delegates to ChiCV with Location 0 and two degrees of freedom, so any change to
            ' ChiCV changes these values.
            Return ChiCV(0, Scale, 2)

        End Function

        '''<summary>
        '''Reciprocal characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function ReciprocalCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ReciprocalCV.Mean = 0
            ReciprocalCV.Median = 0
            ReciprocalCV.Mod = 0
            ReciprocalCV.Variance = 0
            ReciprocalCV.Kurtosis = 0
            ReciprocalCV.Skew = 0
            ReciprocalCV.Quartile1 = 0
            ReciprocalCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Rectangular characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter (interval starting point)
        '''Scale    - scale parameter (interval ending point)
        '''</summary>
        Public Shared Function RectangularCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            ' Location and Scale are the two ends of the interval here. Location 2 and Scale 6
            ' give a mean and median of 4, a variance of about 1.3333, and quartiles of 3 and 5.
            RectangularCV.Mean = (Location + Scale) / 2
            RectangularCV.Median = (Location + Scale) / 2
            ' Every point of the interval has the same density, so there is no single mode.
            RectangularCV.Mod = Double.NaN
            RectangularCV.Variance = System.Math.Pow(Scale - Location, 2) / 12
            RectangularCV.Kurtosis = 1.2
            RectangularCV.Skew = 0
            RectangularCV.Quartile1 = (3 * Location + Scale) / 4
            RectangularCV.Quartile3 = (3 * Scale + Location) / 4
        End Function

        '''<summary>
        '''Semicircular characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''</summary>
        Public Shared Function SemicircularCV(ByVal Location As Double, ByVal Scale As Double) As DistributionCharacteristicValues
            SemicircularCV.Mean = Location
            SemicircularCV.Median = Location
            SemicircularCV.Mod = Location
            ' Scale 2 gives a variance of 1.
            SemicircularCV.Variance = (Scale ^ 2) / 4
            SemicircularCV.Kurtosis = -1
            SemicircularCV.Skew = 0
            SemicircularCV.Quartile1 = Location - 0.404 * Scale
            SemicircularCV.Quartile3 = Location + 0.404 * Scale
        End Function

        '''<summary>
        '''StudentT characteristic values
        '''
        '''X                - (random variable)
        '''Location         - location parameter (represents the mean/median/mode of the distribution)
        '''Scale            - scale parameter
        '''DegreesOfFreedom - the number of degrees of freedom
        '''</summary>
        Public Shared Function StudentTCV(ByVal Location As Double, ByVal Scale As Double, ByVal DegreesOfFreedom As Integer) As DistributionCharacteristicValues
            StudentTCV.Mean = Location
            StudentTCV.Median = Location
            StudentTCV.Mod = Location
            ' / on Integer operands returns Double, so 5 degrees give 5 / 3, about 1.6667, not 1.
            ' With 2 degrees the division by zero gives positive infinity rather than raising an
            ' exception.
            StudentTCV.Variance = DegreesOfFreedom / (DegreesOfFreedom - 2) * System.Math.Pow(Scale, 2)
            StudentTCV.Kurtosis = 3 * (System.Math.Pow(DegreesOfFreedom - 2, 2) * SpecialFunctions.Gamma(DegreesOfFreedom / 2 - 2) / (4 * SpecialFunctions.Gamma(DegreesOfFreedom / 2)) - 1)
            StudentTCV.Skew = 0
            StudentTCV.Quartile1 = Double.NaN
            StudentTCV.Quartile3 = Double.NaN
        End Function

        '''<summary>
        '''Triangular characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function TriangularCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            TriangularCV.Mean = 0
            TriangularCV.Median = 0
            TriangularCV.Mod = 0
            TriangularCV.Variance = 0
            TriangularCV.Kurtosis = 0
            TriangularCV.Skew = 0
            TriangularCV.Quartile1 = 0
            TriangularCV.Quartile3 = 0
        End Function

        '''<summary>
        '''Weinbull characteristic values
        '''
        '''X        - (random variable)
        '''Location - location parameter
        '''Scale    - scale parameter
        '''Shape    - shape parameter
        '''</summary>
        Public Shared Function WeinbullCV(ByVal Location As Double, ByVal Scale As Double, ByVal Shape As Double) As DistributionCharacteristicValues
            WeinbullCV.Mean = 0
            WeinbullCV.Median = 0
            WeinbullCV.Mod = 0
            WeinbullCV.Variance = 0
            WeinbullCV.Kurtosis = 0
            WeinbullCV.Skew = 0
            WeinbullCV.Quartile1 = 0
            WeinbullCV.Quartile3 = 0
        End Function

    End Class

End Namespace
