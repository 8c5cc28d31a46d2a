''' <summary>
''' Joins the statistics, table, display mode, graph and measure style contracts into one query. It
''' adds the query's context: client, solution, project, the server, database and cube objects with
''' their names, the default measure, the MDX text, parameters and history.
''' </summary>
Public Interface IQueryBase
    Inherits IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, IQueryGraphStyle, IMeasureStyle

#Region " Properties "

    ReadOnly Property Client As Client
    ReadOnly Property Solution As Solution
    ReadOnly Property Project As Project
    ReadOnly Property Server As Server.Server
    ReadOnly Property Database As Server.Database
    ReadOnly Property Cube As Server.Cube
    ReadOnly Property DefaultMeasure() As Server.Measure
    Property ServerName As String
    Property DatabaseName As String
    Property CubeName As String
    Property MdxCommand As String

    ReadOnly Property QueryParameters As QueryParameters
    ReadOnly Property QueryHistories As QueryHistories

#End Region

End Interface
