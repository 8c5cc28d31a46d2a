''' <summary>
''' Holds the valid measures of one measure group in the list inherited from BaseCollectionObject.
''' That group's RegisteredMeasures property fills it. Lookup is by position, or by name ignoring
''' case. Add rejects only names that match exactly, Insert places a measure at any index with no
''' duplicate check, and Remove and Contains work on the measure object itself. The server,
''' database, cube and client are reached through the owning group.
''' </summary>
Friend Class RegisteredMeasures
    Inherits BaseCollectionObject

#Region " Enclosing Objects Region "

    Private mvarRegisteredMeasureGroup As RegisteredMeasureGroup

#End Region

#Region " Public Class Methods "

    Public Sub New(ByRef MyRegisteredMeasureGroup As RegisteredMeasureGroup)
        mvarRegisteredMeasureGroup = MyRegisteredMeasureGroup
    End Sub

    ''' <summary>
    ''' Names are compared exactly and with case, unlike the string Item lookup, so "Margin" and
    ''' "margin" are both added. A duplicate is not stored, and the index returned is that of
    ''' the existing measure.
    ''' </summary>
    Public Function Add(ByVal MyCategory As RegisteredMeasure) As Integer
        If CheckingExistingItem(MyCategory.Name) = False Then
            Insert(List.Count, MyCategory)
            Return (List.Count - 1)
        Else
            Return IndexOf(Me.Item(MyCategory.Name))
        End If
    End Function
    Public Overloads Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As RegisteredMeasure)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public Overloads ReadOnly Property Item(ByVal Index As Integer) As RegisteredMeasure
        Get
            Return CType(List.Item(Index), RegisteredMeasure)
        End Get
    End Property
    ''' <summary>
    ''' Returns the first measure in list order whose name matches ignoring case, or Nothing when
    ''' none does. Passing Nothing as the name throws on ToUpper.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As RegisteredMeasure
        Get
            For Each tmpCategory As RegisteredMeasure In List
                If tmpCategory.Name.ToUpper.Equals(MyNetworkName.ToUpper) = True Then
                    Return tmpCategory
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As RegisteredMeasure)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As RegisteredMeasure) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' An exact, case-sensitive scan used only by Add. An empty collection returns False without
    ''' looping, and a measure whose Name was set to Nothing throws on Equals.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmpMeasure As RegisteredMeasure = Item(i)
            If tmpMeasure.Name.Equals(Key) = True Then Return True
        Next
        Return False
    End Function

#End Region

#Region " Public Enclosing Objects Properties Region "

    ''' <summary>
    ''' These getters delegate to the owning group and throw NullReferenceException if it is
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property RegisteredMeasureGroup() As RegisteredMeasureGroup
        Get
            Return mvarRegisteredMeasureGroup
        End Get
    End Property
    Public ReadOnly Property RegisteredCube() As RegisteredCube
        Get
            Return mvarRegisteredMeasureGroup.RegisteredCube
        End Get
    End Property
    Public ReadOnly Property RegisteredDatabase() As RegisteredDatabase
        Get
            Return mvarRegisteredMeasureGroup.RegisteredDatabase
        End Get
    End Property
    Public ReadOnly Property RegisteredServer() As RegisteredServer
        Get
            Return mvarRegisteredMeasureGroup.RegisteredServer
        End Get
    End Property
    Public ReadOnly Property Client() As RegisteredClient
        Get
            Return mvarRegisteredMeasureGroup.Client
        End Get
    End Property

#End Region

End Class
