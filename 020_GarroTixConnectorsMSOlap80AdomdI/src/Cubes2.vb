''' <summary>
''' Holds the cubes of one Database in a generic List(Of Cube) and adds a duplicate-name check and a
''' name indexer on top of the list's own members. The Add overloads and the name lookups compare
''' Name exactly, case included, scanning in order. Database, Server and Client come from the
''' Database given to the constructor.
''' </summary>
Public Class Cubes2
    Inherits System.Collections.Generic.List(Of Cube)

    Dim mvarDatabase As Database

    Public Sub New(ByRef MyDatabase As Database)
        mvarDatabase = MyDatabase
    End Sub
    ''' <summary>
    ''' Silently drops a cube whose Name is already present. List(Of T).Add is not overridable, so a
    ''' call made through a List(Of Cube) reference reaches the base Add and skips this check.
    ''' </summary>
    Public Overloads Sub Add(ByVal MyCategory As Cube)
        If Not CheckingExistingItem(MyCategory) Then
            Insert(Count, MyCategory)
        End If
    End Sub
    ''' <summary>
    ''' With MyCheckUniqueName False, the cube is appended even if its name is taken, returning
    ''' Count - 1 (e.g. 2 when two cubes were stored). With True, a duplicate instead returns
    ''' List.IndexOf of the passed instance.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As Cube, ByVal MyCheckUniqueName As Boolean) As Integer
        If MyCheckUniqueName Then
            If Not CheckingExistingItem(MyCategory) Then
                Insert(Count, MyCategory)
                Return Me.Count - 1
            Else
                Return IndexOf(MyCategory)
            End If
        Else
            Insert(Count, MyCategory)
            Return Count - 1
        End If
    End Function

    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As Cube
            For counter = 0 To Me.Count - 1
                itemCategory = Me.Item(counter)
                If itemCategory.Name.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    Private Function CheckingExistingItem(ByVal MyCategory As Cube) As Boolean
        If Count <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As Cube
            For counter = 0 To Me.Count - 1
                itemCategory = Me.Item(counter)
                If itemCategory.Name.Equals(MyCategory.Name) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    ''' <summary>
    ''' Me.Item(counter) resolves to the list's Integer indexer, so this is a linear scan returning
    ''' the first exact Name match. It returns Nothing for an empty list or when nothing matches.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As Cube
        Get
            If Count <= 0 Then
                Return Nothing
            Else
                Dim counter As Integer
                Dim itemCategory As Cube
                For counter = 0 To Me.Count - 1
                    itemCategory = Me.Item(counter)
                    If itemCategory.Name.Equals(Mykey) Then
                        Return itemCategory
                    End If
                Next
                Return Nothing
            End If
        End Get
    End Property
    ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Cubes
        End Get
    End Property
    ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
    ReadOnly Property Database() As Database
        Get
            Return mvarDatabase
        End Get
    End Property
    ReadOnly Property Server() As Server
        Get
            Return mvarDatabase.Server
        End Get
    End Property
    ReadOnly Property Client() As Client
        Get
            Return mvarDatabase.Client
        End Get
    End Property
End Class
