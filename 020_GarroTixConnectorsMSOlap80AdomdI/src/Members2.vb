' Keeps Member objects in the list of BaseCollectionObject, created for either a level with a
' parent member or a hierarchy; the constructor arguments are only stored. Two ways of adding
' exist: Add always appends, while AddMember skips a member whose UniqueName is already listed.
' Lookups scan the list in order and return the first match or Nothing.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server


Public Class Members2
    Inherits BaseCollectionObject

    Private mvarLevel As Level
    Private mvarParentMember As Member
    Private mvarHeirarchy As Heirarchy

   
    Public Sub New(ByRef MyLevel As Level, ByRef MyParentMember As Member)
        mvarLevel = MyLevel
        mvarParentMember = MyParentMember
    End Sub

    Public Sub New(ByRef MyHeirarchy As Heirarchy)
        mvarHeirarchy = MyHeirarchy
    End Sub

    ''' <summary>
    ''' No duplicate check: adding the same member twice to an empty list gives two entries and
    ''' returns 0 and then 1.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Member) As Integer
        Insert(MyBase.List.Count, MyCategory)
        Return MyBase.List.Count - 1
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Member)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Member
        Get
            Return MyBase.List(Index)
        End Get
    End Property

    ''' <summary>
    ''' Matches by Name with the = operator, unlike ItemByUniqueName, which compares UniqueName.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Member
        Get
            Dim i As Member
            For Each i In MyBase.List
                If i.Name = MyNetworkName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As Member)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As Member) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    ''' <summary>
    ''' Matches UniqueName with ordinal, case-sensitive Equals; an empty list returns False
    ''' immediately.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean

        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As Member = Item(i)
            If tmp.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property ItemByUniqueName(ByVal MyUniqueName As String) As Member
        Get
            Dim i As Member
            For Each i In MyBase.List
                If i.UniqueName = MyUniqueName Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' On a duplicate UniqueName nothing is inserted and Me.IndexOf of the passed member is
    ''' returned.
    ''' </summary>
    Public Function AddMember(ByVal MyCategory As Member) As Integer
        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            Me.Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function


    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Members
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
End Class
