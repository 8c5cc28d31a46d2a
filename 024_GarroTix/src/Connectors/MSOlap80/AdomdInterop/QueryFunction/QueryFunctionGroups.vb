' An ordered collection of QueryFunctionGroup objects belonging to one query client. Groups are
' keyed by Name. Add appends a group only when no stored group has that name, and the string
' indexer returns the first group whose Name matches, or Nothing. Insert and Remove go straight to
' the underlying list with no name check, so only Add keeps names unique.
Namespace Connectors.MSOlap80.AdomdInterop.QueryFunction

Public Class QueryFunctionGroups : Inherits BaseCollectionObject

    Private mvarQueryClient As QueryClient

    Public Sub New(ByRef MyQueryClient As QueryClient)
        Me.mvarObjectType = ObjectTypeEnum.QueryFunctionGroups
        Me.mvarModuleName = ""

        Me.mvarQueryClient = MyQueryClient
    End Sub

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryFunctionGroup
        Get
            Return CType(List.Item(MyIndex), QueryFunctionGroup)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryFunctionGroup
        Get
            ' This is a linear scan in list order, so if Insert has let in two groups with the
            ' same name, the earlier one wins.
            For Each MyItem As QueryFunctionGroup In List
                If MyItem.Name = MyItemName Then
                    Return MyItem
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property QueryClient() As QueryClient
        Get
            Return Me.mvarQueryClient
        End Get
    End Property

    Public Function Add(ByVal MyCategory As QueryFunctionGroup) As Integer
        ' When the name already exists, the index returned is looked up for the passed object
        ' itself, not for the stored group that holds that name.
        If Me.CheckingExistingItem(MyCategory.Name) = False Then
            Me.Insert(List.Count, MyCategory)

            ' The group is appended at List.Count, so its index is Count - 1. For example, with
            ' three groups stored it is inserted at 3 and 3 is returned.
            Return List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryFunctionGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryFunctionGroup)
        List.Remove(MyCategory)
    End Sub

    Public Function Contains(ByVal MyCategory As QueryFunctionGroup) As Boolean
        Return List.Contains(MyCategory)
    End Function

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyIndex As Integer

        If Me.Count > 0 Then
            For MyIndex = 0 To Me.Count - 1
                Dim MyItem As QueryFunctionGroup = Me.Item(MyIndex)

                ' String.Equals compares case-sensitively, so "Math" and "math" count as different
                ' groups and both can be added.
                If MyItem.Name.Equals(Key) Then
                    Return True
                End If
            Next
        End If

        Return False
    End Function

End Class

End Namespace
