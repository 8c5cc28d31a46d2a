''' <summary>
''' Holds one evaluated reading of a KPI: its raw and formatted value, its goal, an integer status
''' and trend, and a weight. All values come in through the constructor and stay as given until a
''' property setter replaces them; nothing here computes or checks them. ObjectType reports
''' KPIResult so that code working with base objects can tell this kind apart.
''' </summary>
Public Class KPIResult
    Inherits BaseObject


#Region " Variables "
    Private mvarKPI As KPI
    ''' <summary>
    ''' Value and Goal are typed Object so that a result of any type, or Nothing, can be kept as is.
    ''' </summary>
    Private mvarValue As Object
    Private mvarGoal As Object
    ''' <summary>
    ''' The display text is kept apart from the raw value, so Value and FormattedValue can be set
    ''' independently and need not agree.
    ''' </summary>
    Private mvarFormattedValue As String
    Private mvarFormattedGoal As String
    Private mvarStatus As Integer
    Private mvarTrend As Integer
    Private mvarWeight As Double
#End Region

#Region " Constructors, Finalize "
    ''' <summary>
    ''' Copies the KPI's Name into the base name at construction, so MyKPI must not be Nothing, and
    ''' a later rename of the KPI is not reflected here.
    ''' </summary>
    Public Sub New(ByRef MyKPI As KPI, ByVal MyValue As Object, ByVal MyGoal As Object, ByVal MyFormattedValue As String, ByVal MyFormattedGoal As String, ByVal MyStatus As Integer, ByVal MyTrend As Integer, ByVal MyWeight As Double)
        MyBase.New()

        mvarKPI = MyKPI
        mvarName = MyKPI.Name
        mvarValue = MyValue
        mvarGoal = MyGoal
        mvarFormattedValue = MyFormattedValue
        mvarFormattedGoal = MyFormattedGoal
        mvarStatus = MyStatus
        mvarTrend = MyTrend
        mvarWeight = MyWeight
    End Sub
#End Region

#Region " Override Properties "
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.KPIResult
        End Get
    End Property
#End Region

#Region " Properties "
    Public Property Value() As Object
        Get
            Return mvarValue
        End Get
        Set(ByVal value As Object)
            mvarValue = value
        End Set
    End Property

    Public Property Goal() As Object
        Get
            Return mvarGoal
        End Get
        Set(ByVal value As Object)
            mvarGoal = value
        End Set
    End Property

    Public Property FormattedValue() As String
        Get
            Return mvarFormattedValue
        End Get
        Set(ByVal value As String)
            mvarFormattedValue = value
        End Set
    End Property

    Public Property Status() As Integer
        Get
            Return mvarStatus
        End Get
        Set(ByVal value As Integer)
            mvarStatus = value
        End Set
    End Property

    Public Property Trend() As Integer
        Get
            Return mvarTrend
        End Get
        Set(ByVal value As Integer)
            mvarTrend = value
        End Set
    End Property


    Public Property Weight() As Double
        Get
            Return mvarWeight
        End Get
        Set(ByVal value As Double)
            mvarWeight = value
        End Set
    End Property
#End Region

End Class
