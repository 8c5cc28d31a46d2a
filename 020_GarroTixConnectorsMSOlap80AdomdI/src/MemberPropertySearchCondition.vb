' Immutable description of one member-property test: the operator and condition types, the
' property name and the value to compare, all fixed by the constructor.
' LevelSearchCondition.IsValid checks MemberPropertyName against four standard member names and
' the captions of the start level's properties.
Option Strict On
Option Explicit On 

Public Class MemberPropertySearchCondition

    Private mvarOperatorType As SearchOperatorTypeEnum
    Private mvarConditionType As SearchConditionTypeEnum
    Private mvarMemberPropertyName As String
    Private mvarSearchValue As String

    Sub New(ByVal OperatorType As SearchOperatorTypeEnum, ByVal MemberPropertyName As String, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String)
        mvarOperatorType = OperatorType
        mvarMemberPropertyName = MemberPropertyName
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
    End Sub

    Public ReadOnly Property OperatorType() As SearchOperatorTypeEnum
        Get
            OperatorType = mvarOperatorType
        End Get
    End Property

    Public ReadOnly Property MemberPropertyName() As String
        Get
            MemberPropertyName = mvarMemberPropertyName
        End Get
    End Property

    Public ReadOnly Property ConditionType() As SearchConditionTypeEnum
        Get
            ConditionType = mvarConditionType
        End Get
    End Property

    Public ReadOnly Property SearchValue() As String
        Get
            SearchValue = mvarSearchValue
        End Get
    End Property

End Class
