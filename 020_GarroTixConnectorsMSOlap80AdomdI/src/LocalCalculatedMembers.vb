''' <summary>
''' The calculated members the user defined locally on a hierarchy (kept in the registered
''' client), looked up by name.
''' </summary>
Public Class LocalCalculatedMembers
    Inherits BaseCollectionObject

    Private mvarHeirarchy As Heirarchy

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        mvarHeirarchy = MyHeirarchy
    End Sub

    Public Function Add(ByVal MyMember As LocalCalculatedMember) As Integer
        Return List.Add(MyMember)
    End Function

    Public Sub Remove(ByVal MyMember As LocalCalculatedMember)
        List.Remove(MyMember)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As LocalCalculatedMember
        Get
            Return CType(List(Index), LocalCalculatedMember)
        End Get
    End Property

    ''' <summary>The definition with this unique name, or Nothing.</summary>
    Public ReadOnly Property ItembyUniqueName(ByVal MyUniqueName As String) As LocalCalculatedMember
        Get
            For Each MyMember As LocalCalculatedMember In List
                If MyMember.UniqueName = MyUniqueName Then Return MyMember
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>The hierarchy the definitions belong to.</summary>
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property
End Class

''' <summary>
''' The calculated sets the user defined locally on a hierarchy, looked up by name.
''' </summary>
Public Class LocalCalculatedSets
    Inherits BaseCollectionObject

    Private mvarHeirarchy As Heirarchy

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        mvarHeirarchy = MyHeirarchy
    End Sub

    Public Function Add(ByVal MySet As LocalCalculatedSet) As Integer
        Return List.Add(MySet)
    End Function

    Public Sub Remove(ByVal MySet As LocalCalculatedSet)
        List.Remove(MySet)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As LocalCalculatedSet
        Get
            Return CType(List(Index), LocalCalculatedSet)
        End Get
    End Property

    ''' <summary>The hierarchy the definitions belong to.</summary>
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property
End Class
