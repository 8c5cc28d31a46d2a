' Typed list of LevelSearchCondition objects built on CollectionBase, which sends every add,
' insert, replace and remove through the overridden hooks below. The hooks throw ArgumentException
' for any element whose runtime type name is not LevelSearchCondition, and the Complete hooks
' raise events afterwards so listeners learn of additions, removals and clears. IsValid accepts
' the set only when each condition is valid on its own and all of them start at the same level
' depth.
Option Strict On
Option Explicit On 

Public Class LevelSearchConditions
    Inherits System.Collections.CollectionBase
    ''' <summary>
    ''' Handlers get Element ByRef, but the events pass a converted expression, so assigning to
    ''' Element in a handler does not change the stored item.
    ''' </summary>
    Public Delegate Sub OnElementAddEventHandler(ByRef Element As LevelSearchCondition)
    Public Delegate Sub OnElementRemoveEventHandler(ByRef Element As LevelSearchCondition)
    Public Delegate Sub OnElementsClearEventHandler()
    Public Event OnElementAdd As OnElementAddEventHandler
    Public Event OnElementRemove As OnElementRemoveEventHandler
    Public Event OnElementsClear As OnElementsClearEventHandler
    Private mvarIsMultiple As Boolean = False

    Default Public Property Item(ByVal Index As Integer) As LevelSearchCondition
        Get
            Return CType(List.Item(Index), LevelSearchCondition)
        End Get
        Set(ByVal Value As LevelSearchCondition)
            List.Item(Index) = Value
        End Set
    End Property

    Public Function Add(ByVal Value As LevelSearchCondition) As Integer
        Return List.Add(Value)
    End Function

    Public Function IndexOf(ByVal Value As LevelSearchCondition) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As LevelSearchCondition)
        List.Insert(Index, Value)
    End Sub

    Public Sub Remove(ByVal Value As LevelSearchCondition)
        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As LevelSearchCondition) As Boolean
        Return List.Contains(Value)
    End Function

    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)
        ' Only the simple type name is compared, so a derived class with another name is refused
        ' while any class named LevelSearchCondition is accepted.
        If Value.GetType().Name <> "LevelSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)
        If Value.GetType().Name <> "LevelSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition.", "Value")
        End If
    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)
        If newValue.GetType().Name <> "LevelSearchCondition" Then
            Throw New ArgumentException("newValue must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition.", "newValue")
        End If
    End Sub

    ''' <summary>
    ''' CollectionBase calls this before inserts, removals and replacements, so each of those is
    ''' checked here as well as in its own hook.
    ''' </summary>
    Protected Overrides Sub OnValidate(ByVal Value As Object)
        If Value.GetType().Name <> "LevelSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LevelSearchCondition.")
        End If
    End Sub

    ''' <summary>
    ''' Raised for both Add and Insert; replacing an item through Item raises no event, since
    ''' OnSetComplete is not overridden.
    ''' </summary>
    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementAdd(CType(value, LevelSearchCondition))
    End Sub

    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementRemove(CType(value, LevelSearchCondition))
    End Sub

    ''' <summary>
    ''' Clear raises only this event, not OnElementRemove for each item.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        RaiseEvent OnElementsClear()
    End Sub

    Public Property isMulitple() As Boolean
        Get
            Return mvarIsMultiple
        End Get
        Set(ByVal value As Boolean)
            mvarIsMultiple = value
        End Set
    End Property

    ''' <summary>
    ''' The depth of the first condition is the reference. Example: depths 2, 2 and 3 give False at
    ''' the third condition, and an empty collection is valid.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim Condition As LevelSearchCondition
            If Count = 0 Then Return True
            Dim Depth As Integer = Item(0).StartLevel.Depth
            For Each Condition In Me
                If Not Condition.IsValid Then
                    Return False
                End If
                If Condition.StartLevel.Depth <> Depth Then
                    Return False
                End If
            Next

            Return True
        End Get
    End Property
End Class
