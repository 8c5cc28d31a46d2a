Option Strict On
Option Explicit On
Imports System
Imports System.Collections.Generic
Imports System.Linq


''' <summary>
''' Query groups of one cube. The inherited List(Of T) members, including the one-argument Add,
''' stay available and do no name check.
''' </summary>
Friend Class RegisteredInnerQueryGroups
    Inherits List(Of RegisteredInnerQueryGroup)

    Private mvarRegisteredCube As RegisteredCube


    Public Sub New(ByRef MyRegisteredCube As RegisteredCube)
        MyBase.New()
        mvarRegisteredCube = MyRegisteredCube
    End Sub


    ''' <summary>
    ''' With MyCheckUniqueName False, or when the name is new, the group is appended and its new
    ''' index returned. When a group of the same name exists the passed object is not appended.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As RegisteredInnerQueryGroup, ByVal MyCheckUniqueName As Boolean) As Integer
        If (MyCheckUniqueName) Then
            If Not (CheckingExistingItem(MyCategory)) Then
                Me.Insert(Me.Count, MyCategory)
                Add = Me.Count - 1
            Else
                Add = Me.FindIndex(Function(MyItem As RegisteredInnerQueryGroup) MyItem.Name.Equals(MyCategory.Name))
            End If
        Else
            Me.Insert(Me.Count, MyCategory)
            Add = Me.Count - 1
        End If

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match on Name; False on an empty list. Being public, it lets a
    ''' caller test a name before building a group.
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
            Dim MyItem As RegisteredInnerQueryGroup = Me.Item(MyPosition)
            If (MyItem.Name.Equals(Key)) Then
                CheckingExistingItem = True
                Exit Function
            End If
        Next
        ' Return the result
        CheckingExistingItem = False
    End Function

    Private Function CheckingExistingItem(ByVal MyCategory As RegisteredInnerQueryGroup) As Boolean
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
            Dim MyItem As RegisteredInnerQueryGroup = Me.Item(MyPosition)
            If (MyItem.Name.Equals(MyCategory.Name)) Then
                CheckingExistingItem = True
                Exit Function
            End If
        Next
        ' Return the result
        CheckingExistingItem = False
    End Function

    ''' <summary>
    ''' Returns the first group whose Name matches exactly, case included, or Nothing.
    ''' Me.Item(Myposition) inside calls the inherited integer indexer, not this property.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RegisteredInnerQueryGroup
        Get
            Dim Myposition As Integer
            ' Check for a zero count
            If Me.Count <= 0 Then
                Item = Nothing
                Exit Property
            End If

            Dim LastPosition As Integer = Me.Count - 1
            For Myposition = 0 To LastPosition
                Dim Myitem As RegisteredInnerQueryGroup = Me.Item(Myposition)
                If (Myitem.Name.Equals(Mykey)) Then
                    Item = Myitem
                    Exit Property
                End If
            Next
            Item = Nothing
        End Get
    End Property

    ''' <summary>
    ''' Database, server and client are all reached through the cube passed to the constructor;
    ''' if that cube is Nothing, each of them throws.
    ''' </summary>
    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            RegisteredCube = mvarRegisteredCube
        End Get
    End Property

    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            RegisteredDatabase = mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property

    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            RegisteredServer = mvarRegisteredCube.RegisteredServer
        End Get
    End Property

    Public ReadOnly Property Client() As RegisteredClient
        Get
            Client = mvarRegisteredCube.Client
        End Get
    End Property
End Class
