' Stores four Double parameters, set together by the constructor or one at a time through matching
' read/write properties, and plugs them into DistributionBase by overriding its descriptive
' members. Each property reads and writes only its own private field, so no call order is needed
' and no value depends on another. The class reports itself as continuous and not symmetric, and
' builds a fresh names collection on each read.
Imports GarroTix.Strings
Imports System.Drawing

Namespace Math.Statistics.Distributions

    ''' <summary>
    ''' Holds a location, a scale and two shape parameters.
    ''' </summary>
    Public Class Bradford
        Inherits DistributionBase

        ''' <summary>
        ''' Backing fields for the four public properties; the constructor and the setters are their
        ''' only writers, and nothing ties one field to another.
        ''' </summary>
        Private mvarLocation As Double
        Private mvarScale As Double
        Private mvarShape1 As Double
        Private mvarShape2 As Double

        ''' <summary>
        ''' Unlike Student and Weinbull, the arguments are stored without any range check, so a zero
        ''' or negative scale is kept as given.
        ''' </summary>
        Public Sub New(Location As Double, Scale As Double, Shape1 As Double, Shape2 As Double)
            mvarLocation = Location
            mvarScale = Scale
            mvarShape1 = Shape1
            mvarShape2 = Shape2
        End Sub

        ''' <summary>
        ''' Each getter assigns to the property's own name, which in Visual Basic sets the value
        ''' returned when the Get block ends.
        ''' </summary>
        Public Property Location() As Double
            Set(value As Double)
                mvarLocation = value
            End Set
            Get
                Location = mvarLocation
            End Get
        End Property

        Public Property Scale() As Double
            Set(value As Double)
                ' No validation here either; the value is stored as given.
                mvarScale = value
            End Set
            Get
                Scale = mvarScale
            End Get
        End Property

        ''' <summary>
        ''' The two shape values are kept independently; neither is compared with the other or with
        ''' Scale, unlike the Triangular Shape setter, which compares against Scale.
        ''' </summary>
        Public Property Shape1() As Double
            Set(value As Double)
                mvarShape1 = value
            End Set
            Get
                Shape1 = mvarShape1
            End Get
        End Property

        Public Property Shape2() As Double
            Set(value As Double)
                mvarShape2 = value
            End Set
            Get
                Shape2 = mvarShape2
            End Get
        End Property


        Public Overrides ReadOnly Property Name As String
            Get
                Return ""
            End Get
        End Property

        ''' <summary>
        ''' A new collection is created on each read, so a caller that adds to or clears the
        ''' returned collection does not affect what later reads return.
        ''' </summary>
        Public Overrides ReadOnly Property AlternativeNames As StringCollection
            Get
                Dim Out As New StringCollection
                Out.Add("")
                Return Out
            End Get
        End Property

        Public Overrides ReadOnly Property IsSimmetric As Boolean
            Get
                Return False
            End Get
        End Property

        ''' <summary>
        ''' Fixed True, so code consulting the base type treats this as a continuous distribution.
        ''' </summary>
        Public Overrides ReadOnly Property IsContinous As Boolean
            Get
                Return True
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing for any Width and Height, so a caller drawing the distribution must
        ''' handle a missing image.
        ''' </summary>
        Public Overrides ReadOnly Property Picture(Optional Width As Integer = 128, Optional Height As Integer = 72) As Bitmap
            Get
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property Mean As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Median As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property [Mod] As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Variance As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Skew As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Kurtosis As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Quartile1 As Double
            Get

            End Get
        End Property

        Public Overrides ReadOnly Property Quartile3 As Double
            Get

            End Get
        End Property

        Public Overrides Function MinCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function MaxCriticalValue(Percents As Double) As Double

        End Function

        Public Overrides Function PDF(X As Double) As Double

        End Function

        ''' <summary>
        ''' The five-argument overloads take X followed by four parameters, one more than the
        ''' three-parameter distributions.
        ''' </summary>
        Public Overloads Function PDF(X As Double, A As Double, B As Double, C As Double, D As Double) As Double

        End Function

        Public Overrides Function CDF(X As Double) As Double

        End Function

        ''' <summary>
        ''' Takes the same argument order as the five-argument PDF overload.
        ''' </summary>
        Public Overloads Function CDF(X As Double, A As Double, B As Double, C As Double, D As Double) As Double

        End Function

    End Class

End Namespace
