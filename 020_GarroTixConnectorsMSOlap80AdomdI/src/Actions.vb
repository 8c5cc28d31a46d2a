''' <summary>
''' Keeps an ordered list of Action objects belonging to one Cube and reaches that cube's Database,
''' Server and Client through it. Items live in the List inherited from BaseCollectionObject. Add
''' refuses a second item whose Name matches exactly, while the string indexer matches names
''' ignoring case. Callers fill the collection themselves, and the only other state is the cube
''' passed to the constructor.
''' </summary>
Public Class Actions
    Inherits BaseCollectionObject

    Dim mvarCube As Cube
    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
    End Sub
    ''' <summary>
    ''' A new name is appended and the result is Count - 1, so the first item gets 0. When the name
    ''' is already taken, nothing is stored and the result is whatever IndexOf reports for the
    ''' passed instance, not for the stored one.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Action) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            List.Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function
    ''' <summary>
    ''' Unlike Add, this inserts at any position and does no duplicate-name check.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Action)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Action
        Get
            Return CType(List.Item(Index), Action)
        End Get
    End Property
    ''' <summary>
    ''' Scans in order comparing upper-cased names, so "Drill" finds an item stored as "DRILL".
    ''' Returns the first match, or Nothing.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Action
        Get
            Dim MyItem As Action
            Dim MyEnum As IEnumerator = List.GetEnumerator()
            While MyEnum.MoveNext()
                MyItem = CType(MyEnum.Current, Action)
                If MyItem.Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Return MyItem
                End If
            End While
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As Action)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As Action) As Boolean
        Return List.Contains(Category)
    End Function
    ''' <summary>
    ''' Exact, case-sensitive test used by Add, so "Drill" and "drill" can both be added, yet the
    ''' string indexer only ever returns the earlier one.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If CDbl(Count) <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As Action
            For counter = 0 To Me.Count - 1
                itemCategory = Me.Item(counter)
                If itemCategory.Name.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Actions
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
            Return Me.Cube.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return Me.Cube.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return Me.Cube.Client
        End Get
    End Property
End Class
