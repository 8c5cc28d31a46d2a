Option Strict On
Option Explicit On 

Imports System.Collections.Generic

''' <summary>
''' Defines the members of a static report
''' </summary>
Public Class QueryStaticReportMembers
    Inherits System.Collections.CollectionBase

    ''' <summary>
    ''' Adds an item to this collection.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryStaticReportMember, Optional ByVal MyCheckUniqueName As Boolean = False) As Integer
        ' With the check on, a member whose unique name is already present is not added. The index
        ' of this exact instance is returned, which is -1 when only another instance with that
        ' name is stored.
        If (MyCheckUniqueName) Then
            If (CheckingExistingItem(MyCategory.MemberUniqueName) = False) Then
                ' Inserting at List.Count appends, so the new item sits at Count - 1. With 3 items
                ' it goes to index 3 and 3 is returned.
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        Else
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If
    End Function

    ''' <summary>
    ''' Inserts an item into this collection by index
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryStaticReportMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    ''' <summary>
    ''' Gets an item by its index
    ''' </summary>
    ''' <remarks>This property is read-only.</remarks>
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryStaticReportMember
        Get
            ' Only the upper bound is checked: indexes past the end return Nothing, while negative
            ' ones still reach List.Item.
            If MyIndex <= Me.Count - 1 Then
                Return CType(List.Item(MyIndex), QueryStaticReportMember)
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Gets an item by its key
    ''' </summary>
    ''' <remarks>This property is read-only.</remarks>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryStaticReportMember
        Get
            Dim MyCategory As QueryStaticReportMember
            Dim I As Integer
            If Me.Count <= 0 Then Return Nothing
            For I = 0 To Me.Count - 1
                MyCategory = Me.Item(I)
                ' The first match wins. String.Equals here is ordinal and case-sensitive, and no
                ' match returns Nothing.
                If MyCategory.MemberUniqueName.Equals(Mykey) Then
                    Return MyCategory
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Removes an item from this collection
    ''' </summary>
    Public Sub Remove(ByVal [Category] As QueryStaticReportMember)
        ' CollectionBase throws ArgumentException when the item is not in the list.
        List.Remove([Category])
    End Sub

    ''' <summary>
    ''' Checks if this collection contains an item
    ''' </summary>
    Public Function Contains(ByVal [Category] As QueryStaticReportMember) As Boolean
        Return List.Contains([Category])
    End Function

    ''' <summary>
    ''' Returns the index of an item in this collection
    ''' </summary>
    Public Function IndexOf(ByVal [Category] As QueryStaticReportMember) As Integer
        Return List.IndexOf([Category])
    End Function

    ''' <summary>
    ''' Checking if item already exists, pass the key
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim MyCategory As QueryStaticReportMember
        Dim I As Integer
        If Me.Count <= 0 Then Return False
        For I = 0 To Me.Count - 1
            MyCategory = Me.Item(I)
            ' This must compare the same way as the string indexer, so Add's duplicate check and
            ' lookup by key agree.
            If MyCategory.MemberUniqueName.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
