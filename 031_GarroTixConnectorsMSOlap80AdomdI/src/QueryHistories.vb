''' <summary>
''' The history steps of one query, in the order they were made. ItemName is unique.
''' </summary>
Public Class QueryHistories
    Inherits BaseCollectionObject

    Private mvarParent As QueryBase

    ''' <summary>
    ''' Keeps the owning query. Solution and Project read through it, so both throw if the
    ''' collection was built with Nothing.
    ''' </summary>
    Public Sub New(ByVal MyParent As QueryBase)
        mvarParent = MyParent
    End Sub

    ''' <summary>
    ''' Appends the step unless one of that name is present; returns its position.
    ''' </summary>
    Public Function Add(ByVal MyQueryHistory As QueryHistory) As Integer
        ' Duplicates are found by ItemName alone. When the name is already present, the argument
        ' is not added. The position returned is looked up for the passed instance, not for the
        ' stored step that has that name.
        If CheckingExistingItem(MyQueryHistory.ItemName) = False Then
            Return List.Add(MyQueryHistory)
        Else
            Return IndexOf(MyQueryHistory)
        End If
    End Function

    Public Sub Remove(ByVal MyQueryHistory As QueryHistory)
        List.Remove(MyQueryHistory)
    End Sub

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryHistories
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryHistory
        Get
            Return CType(List.Item(MyIndex), QueryHistory)
        End Get
    End Property

    Public ReadOnly Property Parent() As QueryBase
        Get
            Return mvarParent
        End Get
    End Property

    Public ReadOnly Property Solution() As Solution
        Get
            Return mvarParent.Solution
        End Get
    End Property

    Public ReadOnly Property Project() As Project
        Get
            Return mvarParent.Project
        End Get
    End Property

    ''' <summary>
    ''' Compares names with a plain linear scan and stops at the first match. An empty collection
    ''' gives False.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        For Each MyQueryHistory As QueryHistory In List
            If MyQueryHistory.ItemName = Key Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Unlike the name overload, this asks List.Contains about the instance itself, so a different
    ''' step with the same ItemName does not count.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal MyQueryHistory As QueryHistory) As Boolean
        Return List.Contains(MyQueryHistory)
    End Function
End Class
