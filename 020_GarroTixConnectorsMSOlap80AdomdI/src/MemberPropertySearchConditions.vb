' Typed CollectionBase list holding the member-property sub-conditions of a LevelSearchCondition,
' where its Count decides IncludesMemberProperties. Each insert, replace and remove passes through
' the overridden hooks, which throw ArgumentException unless the element's runtime type name is
' MemberPropertySearchCondition, and the Complete hooks raise add, remove and clear events
' afterwards. It follows the same pattern as LevelSearchConditions but has no validity check or
' flag of its own.
Option Strict On
Option Explicit On 

Public Class MemberPropertySearchConditions
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' The events pass a converted expression, so a handler assigning to Element leaves the stored
    ''' item unchanged.
    ''' </summary>
    Public Delegate Sub OnElementAddEventHandler(ByRef Element As MemberPropertySearchCondition)
    Public Delegate Sub OnElementRemoveEventHandler(ByRef Element As MemberPropertySearchCondition)
    Public Delegate Sub OnElementsClearEventHandler()
    Public Event OnElementAdd As OnElementAddEventHandler
    Public Event OnElementRemove As OnElementRemoveEventHandler
    Public Event OnElementsClear As OnElementsClearEventHandler

    Default Public Property Item(ByVal Index As Integer) As MemberPropertySearchCondition
        Get
            Return CType(List.Item(Index), MemberPropertySearchCondition)
        End Get
        Set(ByVal Value As MemberPropertySearchCondition)
            List.Item(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As MemberPropertySearchCondition) As Integer
        Return List.Add(Value)
    End Function

    Public Function IndexOf(ByVal Value As MemberPropertySearchCondition) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As MemberPropertySearchCondition)
        List.Insert(Index, Value)
    End Sub

    Public Sub Remove(ByVal Value As MemberPropertySearchCondition)
        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As MemberPropertySearchCondition) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' Only the simple type name is compared, so a derived class with another name is refused.
        If Value.GetType().Name <> "MemberPropertySearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchCondition.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        If Value.GetType().Name <> "MemberPropertySearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchCondition.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType().Name <> "MemberPropertySearchCondition" Then
            Throw New ArgumentException("newValue must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchCondition.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before every insert, removal and replacement, ahead of the
    ''' specific hooks above.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal Value As Object)
        If Value.GetType().Name <> "MemberPropertySearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberPropertySearchCondition.")
        End If
    End Sub

    ''' <summary>
    ''' Raised for Add and Insert alike; replacing an item through Item raises no event, since
    ''' OnSetComplete is not overridden.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementAdd(CType(value, MemberPropertySearchCondition))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementRemove(CType(value, MemberPropertySearchCondition))
    End Sub

    ''' <summary>
    ''' Clear raises only this event, not OnElementRemove for each item removed.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        RaiseEvent OnElementsClear()
    End Sub
End Class
