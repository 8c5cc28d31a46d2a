''' <summary>
''' A member of a result cell: the ADOMD member, its level and the table axis it sits on.
''' </summary>
Public Interface ITableMember
    ReadOnly Property Level() As Server.Level
    ReadOnly Property Member() As Microsoft.AnalysisServices.AdomdClient.Member
    Property TableAxis() As TableAxisIndexEnum
End Interface

''' <summary>
''' A result cell reduced to its measure and the members that address it.
''' </summary>
Public Interface ITableCell
    ReadOnly Property CellMembers() As List(Of ITableMember)
    ReadOnly Property QueryMeasure() As QueryMeasure
End Interface

''' <summary>
''' The isolate commands a query result builds from the members the user picked.
''' </summary>
Public Interface IQueryMeasures
    Sub GetIsolateMdxCommand(ByRef MyMembers As QueryTableParserMembers, Optional ByRef MyColumnAxisMdx As String = "", Optional ByRef MyRowAxisMdx As String = "")
    Sub GetIsolateMdxCommand(ByRef MyMembers As QueryAdomdCellMembers, Optional ByRef MyColumnAxisMdx As String = "", Optional ByRef MyRowAxisMdx As String = "")
    Function GetIsolateMdxCommand(ByRef MyTableCellMember As QueryTableParserMember) As String
    Function GetIsolateMdxCommand(ByRef MyTableCellMember As Microsoft.AnalysisServices.AdomdClient.Member, ByVal MyTableAxisIndexEnum As TableAxisIndexEnum) As String
    Function GetIsolateParentMdxCommand(ByRef MyTableCellMember As QueryTableParserMember) As String
End Interface

''' <summary>
''' The exception (highlight) settings of a measure.
''' </summary>
Public Interface IException
    Property IsExceptionDefined() As Boolean
    Property ExcludeEmptyCells() As Boolean
End Interface

''' <summary>
''' The table display settings a measure carries.
''' </summary>
Public Interface ITableConfiguration
End Interface
