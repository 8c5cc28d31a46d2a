Option Strict On
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Linq

''' <summary>
''' Stored queries of one group. Besides the members here, the inherited List(Of T) members,
''' including the one-argument Add, stay available and do no name check.
''' </summary>
Friend Class RegisteredInnerQueries
    Inherits List(Of RegisteredInnerQuery)
    Private mvarRegisteredInnerQueryGroup As RegisteredInnerQueryGroup


    Public Sub New(ByRef MyRegisteredInnerQueryGroup As RegisteredInnerQueryGroup)
        MyBase.New()
        mvarRegisteredInnerQueryGroup = MyRegisteredInnerQueryGroup
    End Sub

    ''' <summary>
    ''' With MyCheckUniqueName False, or when the name is new, the query is appended and its new
    ''' index returned. When a query of the same name exists the passed object is not appended.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As RegisteredInnerQuery, ByVal MyCheckUniqueName As Boolean) As Integer
        If (MyCheckUniqueName) Then
            If Not (CheckingExistingItem(MyCategory)) Then
                Me.Insert(Me.Count, MyCategory)
                Add = Me.Count - 1
            Else
                Add = Me.FindIndex(Function(q As RegisteredInnerQuery) q.Name.Equals(MyCategory.Name))
            End If
        Else
            Me.Insert(Me.Count, MyCategory)
            Add = Me.Count - 1
        End If
    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on Name; False on an empty list.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        ' Since we are looping I decided to revert to a more basic Loop as
        ' opposed to the For_Each option since we have the actual count anyway.

        ' Check for a zero count
        If Me.Count <= 0 Then
            CheckingExistingItem = False
            Exit Function
        End If

        Dim MyPosition As Integer
        Dim LastPosition As Integer = Me.Count - 1
        For MyPosition = 0 To LastPosition
            Dim MyItem As RegisteredInnerQuery = Me.Item(MyPosition)
            If (MyItem.Name.Equals(Key)) Then
                CheckingExistingItem = True
                Exit Function
            End If
        Next
        ' Return the result
        CheckingExistingItem = False
    End Function

    Private Function CheckingExistingItem(ByVal MyCategory As RegisteredInnerQuery) As Boolean
        ' Since we are looping I decided to revert to a more basic Loop as
        ' opposed to the For_Each option since we have the actual count anyway.

        ' Check for a zero count
        If Me.Count <= 0 Then
            CheckingExistingItem = False
            Exit Function
        End If

        Dim MyPosition As Integer
        Dim LastPosition As Integer = Me.Count - 1
        For MyPosition = 0 To LastPosition
            Dim MyItem As RegisteredInnerQuery = Me.Item(MyPosition)
            If (MyItem.Name.Equals(MyCategory.Name)) Then
                CheckingExistingItem = True
                Exit Function
            End If
        Next
        ' Return the result
        CheckingExistingItem = False
    End Function

    ''' <summary>
    ''' Returns the first query whose Name matches exactly, case included, or Nothing when none
    ''' does. Me.Item(Myposition) inside calls the inherited integer indexer, not this property.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RegisteredInnerQuery
        Get
            Dim Myposition As Integer
            ' Check for a zero count
            If Me.Count <= 0 Then
                Item = Nothing
                Exit Property
            End If

            Dim LastPosition As Integer = Me.Count - 1
            For Myposition = 0 To LastPosition
                Dim Myitem As RegisteredInnerQuery = Me.Item(Myposition)
                If (Myitem.Name.Equals(Mykey)) Then
                    Item = Myitem
                    Exit Property
                End If
            Next
            Item = Nothing
        End Get
    End Property

End Class
