' Holds the NamedSet objects of one NamedSetGroup in the list of BaseCollectionObject. Add keeps
' Name unique, while lookups can go by index, by Name or by UniqueName, each returning the first
' match in list order. Cube, Database, Server and Client are forwarded to the owning NamedSetGroup
' on every call rather than stored here.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class NamedSets
    Inherits BaseCollectionObject

    Private mvarNamedSetGroup As NamedSetGroup

    Public Sub New(ByRef MyNamedSetGroup As NamedSetGroup)
        mvarNamedSetGroup = MyNamedSetGroup
    End Sub

    ''' <summary>
    ''' Uniqueness is checked on Name, not UniqueName, so two sets with equal names but different
    ''' unique names cannot both be added; on a duplicate Me.IndexOf of the passed set is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As NamedSet) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As NamedSet)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As NamedSet
        Get
            Return MyBase.List(Index)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As NamedSet
        Get
            Dim i As NamedSet
            For Each i In MyBase.List
                If i.Name = MyNetworkName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Compares UniqueName with =, whereas Add's duplicate check uses Name; returns Nothing when
    ''' none matches.
    ''' </summary>
    Public ReadOnly Property ItembyUniqueName(ByVal MyNetworkName As String) As NamedSet
        Get
            Dim i As NamedSet
            For Each i In MyBase.List
                If i.UniqueName = MyNetworkName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As NamedSet)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As NamedSet) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive Name match; an empty list returns False immediately.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As NamedSet = Item(i)
            If tmp.Name.Equals(Key) Then Return True
        Next
        Return False
    End Function

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.NamedSets
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    ''' <summary>
    ''' Reads through mvarNamedSetGroup each time, so it follows whatever that group reports at the
    ''' moment of the call.
    ''' </summary>
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarNamedSetGroup.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarNamedSetGroup.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarNamedSetGroup.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarNamedSetGroup.Client
        End Get
    End Property
End Class
