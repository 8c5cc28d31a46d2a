Option Explicit On
Option Strict On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

''' <summary>
''' OperatorNone is 0, so an unassigned value reads as no operator.
''' </summary>
Public Enum ParserParameterOperator
    OperatorNone
    OperatorLess
    OperatorLessOrEqual
    OperatorEqual
    OperatorMoreOrEqual
    OperatorMore
    OperatorDifferent
    OperatorNot
    OperatorNotIsEmpty
    OperatorNotNull
    ' Operators the upper parts set that had no value here; each gets its own.
    [IN] = 10
    NotIn = 11
    SEARCH_CONDITION = 12
    IsNull = 13
    [LIKE] = 14
    ParserParameterOperator_UserParam = 15
    Value = 16
    ' Names the upper parts use for the same values.
    NONE = OperatorNone
    [Empty] = OperatorNone
    ParserParameterOperatorNone = OperatorNone
    NOTEQUAL = OperatorDifferent
    E_NotEqual = OperatorDifferent
    NOT_EQUAL = OperatorDifferent
    optionOperatorNotIsEmpty = OperatorNotIsEmpty
    E_LesserThen = OperatorLess
    LESSTHAN = OperatorLess
    LESS = OperatorLess
    optionOperatorLess = OperatorLess
    ParserParameterOperatorLessThan = OperatorLess
    E_LesserEqual = OperatorLessOrEqual
    LESSTHANOREQUAL = OperatorLessOrEqual
    LESS_OR_EQUAL = OperatorLessOrEqual
    optionOperatorLessOrEqual = OperatorLessOrEqual
    optionOperatorLE = OperatorLessOrEqual
    ParserParameterOperatorLessOrEqualThan = OperatorLessOrEqual
    E_GreaterThen = OperatorMore
    GREATER = OperatorMore
    MORETHAN = OperatorMore
    optionOperatorMore = OperatorMore
    ParserParameterOperatorMoreThan = OperatorMore
    E_GreaterEqual = OperatorMoreOrEqual
    GREATER_OR_EQUAL = OperatorMoreOrEqual
    MORETHANOREQUAL = OperatorMoreOrEqual
    optionOperatorMoreOrEqual = OperatorMoreOrEqual
    ParserParameterOperatorMoreOrEqualThan = OperatorMoreOrEqual
    E_Equal = OperatorEqual
    EQUAL = OperatorEqual
    optionOperatorEqual = OperatorEqual
    ParserParameterOperatorIs = OperatorEqual
    optionOperatorNotNull = OperatorNotNull
    ISNOTNULL = OperatorNotNull
    optionOperatorNot = OperatorNot
    ParserParameterOperatorIsNot = OperatorNot
    ' The set function list's caption writer shows the NOT member list under this name.
    _IN = OperatorNot
    optionOperatorNULL = IsNull
    ' Names the solutions code uses for the same values.
    NoOperator = OperatorNone
    _none = OperatorNone
    INLINE_OPERATOR_EQUAL = OperatorEqual
    Different = OperatorDifferent
    NotEquals = OperatorDifferent
    OperatorNotEqual = OperatorDifferent
    INLINE_OPERATOR_NOTEQUAL = OperatorDifferent
    Smaller = OperatorLess
    Lower = OperatorLess
    LowerThan = OperatorLess
    INLINE_OPERATOR_LESS_THAN = OperatorLess
    SmallerEqual = OperatorLessOrEqual
    LessEqual = OperatorLessOrEqual
    LessAndEqual = OperatorLessOrEqual
    LowerEqual = OperatorLessOrEqual
    LowerThanOrEqual = OperatorLessOrEqual
    INLINE_OPERATOR_LESS_THAN_OR_EQUAL = OperatorLessOrEqual
    Bigger = OperatorMore
    GreaterThan = OperatorMore
    OperatorGreater = OperatorMore
    INLINE_OPERATOR_GREATER_THAN = OperatorMore
    BiggerEqual = OperatorMoreOrEqual
    GreaterEqual = OperatorMoreOrEqual
    GreaterAndEqual = OperatorMoreOrEqual
    GreaterThanOrEqual = OperatorMoreOrEqual
    OperatorGreaterOrEqual = OperatorMoreOrEqual
    INLINE_OPERATOR_GREATER_THAN_OR_EQUAL = OperatorMoreOrEqual
    INLINE_OPERATOR_LIKE = [LIKE]
    ParameterValue = Value
    [Equals] = OperatorEqual
    ' Operators the solutions code uses that had no value here; each gets its own.
    Containing = 17
    Contains = Containing
    ConsistsOf = Containing
End Enum

''' <summary>
''' An unassigned variable holds 0, which is Columns, not Undefined. Undefined must be set
''' explicitly.
''' </summary>
Public Enum ParserAxisIndex
    AxisIndexUndefined = -1
    AxisIndexColumns = 0
    AxisIndexRows = 1
    AxisIndexFilter = 2
    ' Names the upper parts use for the same axes.
    Columns = AxisIndexColumns
    ColumnsAxis = AxisIndexColumns
    Column = AxisIndexColumns
    cpAxisColumns = AxisIndexColumns
    olapColumnAxis = AxisIndexColumns
    ParserAxisColumn = AxisIndexColumns
    AxisColumn = AxisIndexColumns
    Rows = AxisIndexRows
    RowsAxis = AxisIndexRows
    Row = AxisIndexRows
    cpAxisRows = AxisIndexRows
    olapRowAxis = AxisIndexRows
    ParserAxisRow = AxisIndexRows
    AxisRow = AxisIndexRows
    ' Names the solutions code uses for the same axes.
    onColumns = AxisIndexColumns
    onRows = AxisIndexRows
End Enum

Public Enum ParserMultisetFunction
    FunctionNone
    FunctionCrossJoin
    FunctionGenerate
End Enum

''' <summary>
''' As with the axis index, an unassigned value is 0, which is Dimension, so Undefined must be
''' set explicitly.
''' </summary>
Public Enum ParserObjectEnum
    Undefined = -1
    Dimension
    Hierarchy
    Level
    Measure
    Member
    ChildMember
    LocalCalculatedMember
    NamedSet
    MemberProperty
    MeasureGroup
    LocalCalculatedSet
    RangeMember
    TimeMember
    KPI
    CPMember
    KPIMember
    CPLevel
    CPInnerQuery
    ' Name the upper parts use for the same object.
    pot_MEMBER = Member
    ' Names the solutions code uses for the same objects, and one of its own.
    Child = ChildMember
    Range = RangeMember
    PeriodToDate = 18
End Enum

Public Enum ParserParameterExpressionConnector
    ExpressionNone
    ExpressionAnd
    ExpressionOr
    ExpressionAndNot
    ExpressionOrNot
    ' Names the upper parts use for the same connectors.
    [Null] = ExpressionNone
    NONE = ExpressionNone
    E_AND = ExpressionAnd
    E_ANDNOT = ExpressionAndNot
    E_OR = ExpressionOr
    E_ORNOT = ExpressionOrNot
    ' Names the solutions code uses for the same connectors.
    NoExpression = ExpressionNone
    ConnectorNone = ExpressionNone
    [DEFAULT] = ExpressionNone
    LogicalAnd = ExpressionAnd
    [And] = ExpressionAnd
    ConnectorAnd = ExpressionAnd
    INLINE_CONNECTOR_AND = ExpressionAnd
    LogicalOr = ExpressionOr
    [Or] = ExpressionOr
    ConnectorOr = ExpressionOr
    INLINE_CONNECTOR_OR = ExpressionOr
    AndNot = ExpressionAndNot
    ConnectorAndNot = ExpressionAndNot
    ConnectorOrNot = ExpressionOrNot
    ' Connectors, arithmetic and brackets the solutions code uses that had no value here; each gets its own.
    LogicalXor = 5
    OperatorIncrement = 6
    OperatorDecrement = 7
    Sum = 8
    INLINE_CONNECTOR_UNION = 9
    INLINE_CONNECTOR_NOT_EQUAL = 10
    [Not] = 11
    Plus = 12
    Minus = 13
    Multiply = 14
    DivideBy = 15
    ConnectorOPEN = 16
    ConnectorCLOSE = 17
    [Xor] = LogicalXor
    INLINE_CONNECTOR_XOR = LogicalXor
End Enum
