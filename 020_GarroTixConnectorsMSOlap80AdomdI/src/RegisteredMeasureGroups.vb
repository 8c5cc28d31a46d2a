''' <summary>
''' Holds the registered measure groups of one cube in the list inherited from BaseCollectionObject,
''' with typed access by position and case-insensitive access by name. Add appends a group only when
''' no entry has exactly the same name. Insert places a group at any index without that check.
''' Remove and Contains pass the object straight to the list, so they match the group object rather
''' than its name. The enclosing server, database and client are reached through the owning cube.
''' </summary>
Friend Class RegisteredMeasureGroups
    Inherits BaseCollectionObject

#Region " Enclosing Objects Region "

    Private mvarRegisteredCube As RegisteredCube

#End Region

#Region " Public Class Methods "

    Public Sub New(ByRef MyRegisteredCube As RegisteredCube)
        mvarRegisteredCube = MyRegisteredCube
    End Sub

    ''' <summary>
    ''' Duplicates are found by exact, case-sensitive name, but the string Item lookup ignores
    ''' case. So "Sales" and "SALES" can both be added, and only the first is found by name. For
    ''' a duplicate, the index of the entry found by that name is returned.
    ''' </summary>
    Public Function Add(ByVal MyCategory As RegisteredMeasureGroup) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else
            Return IndexOf(Me.Item(MyCategory.Name))
        End If
    End Function
    Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredMeasureGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As RegisteredMeasureGroup
        Get
            Return CType(List.Item(Index), RegisteredMeasureGroup)
        End Get
    End Property
    ''' <summary>
    ''' Returns the first group in list order whose name matches ignoring case, or Nothing when none
    ''' does. Passing Nothing as the name throws on ToUpper.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredMeasureGroup
        Get
            For Each tmpCategory As RegisteredMeasureGroup In List
                If tmpCategory.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return tmpCategory
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As RegisteredMeasureGroup)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As RegisteredMeasureGroup) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' A case-sensitive scan used only by Add. An empty collection returns False at once, and a
    ''' group whose Name is Nothing throws on Equals.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmpMeasureGroup As RegisteredMeasureGroup = Item(i)
            If tmpMeasureGroup.Name.Equals(Key) = True Then Return True
        Next
        Return False
    End Function

#End Region

#Region " Public Enclosing Objects Properties Region "

    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return mvarRegisteredCube
        End Get
    End Property
    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return mvarRegisteredCube.RegisteredDatabase
        End Get
    End Property
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return mvarRegisteredCube.RegisteredServer
        End Get
    End Property
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return mvarRegisteredCube.Client
        End Get
    End Property

#End Region

End Class
