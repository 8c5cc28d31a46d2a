''' <summary>
''' The levels of a hierarchy, in level-number order as the hierarchy adds them.
''' </summary>
Public Class Levels
    Inherits BaseCollectionObject

    Private mvarHeirarchy As Heirarchy

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        mvarHeirarchy = MyHeirarchy
    End Sub

    Public Function Add(ByVal MyLevel As Level) As Integer
        Return List.Add(MyLevel)
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyLevel As Level)
        List.Insert(MyIndex, MyLevel)
    End Sub

    Public Sub Remove(ByVal MyLevel As Level)
        List.Remove(MyLevel)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Level
        Get
            Return CType(List(Index), Level)
        End Get
    End Property

    ''' <summary>
    ''' The level with this name or unique name, ignoring case; Nothing when there is none.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyName As String) As Level
        Get
            For Each oLevel As Level In List
                If String.Equals(oLevel.Name, MyName, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(oLevel.UniqueName, MyName, StringComparison.OrdinalIgnoreCase) Then Return oLevel
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property ItemByUniqueName(ByVal MyUniqueName As String) As Level
        Get
            For Each oLevel As Level In List
                If String.Equals(oLevel.UniqueName, MyUniqueName, StringComparison.OrdinalIgnoreCase) Then Return oLevel
            Next
            Return Nothing
        End Get
    End Property
End Class

''' <summary>
''' The members cached per level with their full (parent-qualified) names.
''' </summary>
Public Class LevelMemberCaches
    Inherits List(Of LevelMemberCache)

    Private mvarLevel As Level

    Public Sub New(ByRef MyLevel As Level)
        mvarLevel = MyLevel
    End Sub

    Default Public Overloads ReadOnly Property Item(ByVal MyUniqueName As String) As LevelMemberCache
        Get
            Return Find(Function(c) c.UniqueName = MyUniqueName)
        End Get
    End Property
End Class
