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
End Enum

Public Enum ParserParameterExpressionConnector
    ExpressionNone
    ExpressionAnd
    ExpressionOr
    ExpressionAndNot
    ExpressionOrNot
End Enum
