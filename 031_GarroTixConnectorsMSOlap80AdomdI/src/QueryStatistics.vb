Option Strict On
Option Explicit On 

''' <summary>
''' Implements the query statistics object
''' </summary>
Public Class QueryStatistics
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics

    ''' <summary>
    ''' Contains the time required to parse the user-originated MDX query
    ''' expression
    ''' </summary>
    Private mvarQueryParseTime As Double = 0

    ''' <summary>
    ''' Values are stored as given, with no unit conversion or range check. The caller fixes the
    ''' unit, and nothing here sums the stages.
    ''' </summary>
    Public Property QueryParseTime() As Double Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics.QueryParseTime
        Get
            Return mvarQueryParseTime
        End Get
        Set(ByVal Value As Double)
            mvarQueryParseTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Contains the time required to execute the final MDX query expression
    ''' on the analysis services
    ''' </summary>
    Private mvarQueryExecutionTime As Double = 0

    Public Property QueryExecutionTime() As Double Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics.QueryExecutionTime
        Get
            Return mvarQueryExecutionTime
        End Get
        Set(ByVal Value As Double)
            mvarQueryExecutionTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Every stage time starts at 0, so a stage that was never measured reads as 0 rather than
    ''' failing.
    ''' </summary>
    Private mvarQueryPrepareGridTime As Double = 0

    ''' <summary>
    ''' Contains the time required to prepare the ADOMD grid based on the result returned
    ''' by the analysis services
    ''' </summary>
    Public Property QueryPrepareGridTime() As Double Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics.QueryPrepareGridTime
        Get
            Return mvarQueryPrepareGridTime
        End Get
        Set(ByVal Value As Double)
            mvarQueryPrepareGridTime = Value
        End Set
    End Property

    ''' <summary>
    ''' Contains the time required to display the result on the specific viewer implementation
    ''' </summary>
    Private mvarQueryDisplayTime As Double = 0

    Public Property QueryDisplayTime() As Double Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics.QueryDisplayTime
        Get
            Return mvarQueryDisplayTime
        End Get
        Set(ByVal Value As Double)
            mvarQueryDisplayTime = Value
        End Set
    End Property

    ''' <summary>
    ''' This is the time of the prepare-data stage. Like the others it starts at 0 and changes only
    ''' through its setter.
    ''' </summary>
    Private mvarQueryPrepareDataTime As Double = 0

    Public Property QueryPrepareDataTime() As Double Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryStatistics.QueryPrepareDataTime
        Get
            Return mvarQueryPrepareDataTime
        End Get
        Set(ByVal Value As Double)
            mvarQueryPrepareDataTime = Value
        End Set
    End Property
End Class
