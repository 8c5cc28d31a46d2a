''' <summary>
''' What every connector object answers, whatever it stands for: its type, id, tooltips, names
''' and the WITH MEMBER expression it needs in a query. BaseObject implements it.
''' </summary>
Public Interface IBaseObject
    ReadOnly Property ObjectType() As ObjectTypeEnum
    ReadOnly Property ObjectID() As String
    ReadOnly Property ShortTooltip() As String
    ReadOnly Property LongTooltip() As String
    ReadOnly Property AssemblyName() As String
    ReadOnly Property ModuleName() As String
    Property Name() As String
    Property UniqueName() As String
    ReadOnly Property WithMemberExpression() As String
    Property DisplayType() As String
End Interface
