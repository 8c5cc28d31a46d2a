' Holds the NamedSetGroup objects of one cube in the list of BaseCollectionObject. Add keeps Name
' unique, and lookups scan the list in order by index or by Name. Database, Server and Client are
' not stored here; each is read from the owning cube on every access, so they need the cube passed
' to the constructor to be set.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class NamedSetGroups
    Inherits BaseCollectionObject

    Private mvarCube As Cube

    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
    End Sub

    ''' <summary>
    ''' A group whose Name exactly matches a listed one is not inserted; Me.IndexOf of the passed
    ''' group is returned instead. A new group's index is Count - 1 after the append, e.g. 3 when
    ''' three groups preceded it.
    ''' </summary>
    Public Function Add(ByVal MyCategory As NamedSetGroup) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As NamedSetGroup)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As NamedSetGroup
        Get
            Return MyBase.List(Index)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first group whose Name equals the key under =, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As NamedSetGroup
        Get
            Dim i As NamedSetGroup
            For Each i In MyBase.List
                If i.Name = MyNetworkName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As NamedSetGroup)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As NamedSetGroup) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive comparison of Name; returns False at once on an empty list.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As NamedSetGroup = Item(i)
            If tmp.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.NamedSetGroups
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarCube.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarCube.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarCube.Client
        End Get
    End Property
End Class
