' An ordered collection of the QueryFunction objects in one group. Unlike the group collection, it
' is keyed by DisplayName: both the duplicate check in Add and the string indexer match on it. The
' client is not stored here. QueryClient reads it through the owning group, which passes itself in
' when it builds this collection.
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction

Public Class QueryFunctions : Inherits BaseCollectionObject

    Private mvarQueryFunctionGroup As QueryFunctionGroup

    Public Sub New(ByRef MyGroup As QueryFunctionGroup)
        Me.mvarObjectType = ObjectTypeEnum.QueryFunction
        Me.mvarModuleName = ""

        Me.mvarQueryFunctionGroup = MyGroup
    End Sub

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryFunction
        Get
            Return CType(List.Item(MyIndex), QueryFunction)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryFunction
        Get
            ' Lookup is by DisplayName, not Name, and the first match in list order is returned.
            ' Nothing is returned when no function matches.
            For Each MyItem As QueryFunction In List
                If MyItem.DisplayName = MyItemName Then
                    Return MyItem
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property QueryFunctionGroup() As QueryFunctionGroup
        Get
            Return Me.mvarQueryFunctionGroup
        End Get
    End Property

    Public ReadOnly Property QueryClient() As QueryClient
        Get
            ' The client is read from the owning group, so a collection created with a Nothing
            ' group throws here.
            Return CType(Me.mvarQueryFunctionGroup.QueryClient, QueryClient)
        End Get
    End Property

    Public Function Add(ByVal MyCategory As QueryFunction) As Integer
        ' Duplicates are judged by DisplayName. Two functions with different Names but the same
        ' display name collapse into one, and the second is not added.
        If Me.CheckingExistingItem(MyCategory.DisplayName) = False Then
            Me.Insert(List.Count, MyCategory)

            ' After appending, the new index is Count - 1. For example, adding to an empty
            ' collection returns 0.
            Return List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryFunction)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryFunction)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryFunction) As Boolean
        Return List.Contains(MyCategory)
    End Function

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyIndex As Integer

        If Me.Count > 0 Then
            For MyIndex = 0 To Me.Count - 1
                Dim MyItem As QueryFunction = Me.Item(MyIndex)

                ' This is an exact, case-sensitive match on DisplayName, the same key the string
                ' indexer uses.
                If MyItem.DisplayName.Equals(Key) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

End Class

End Namespace
