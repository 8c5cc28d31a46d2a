''' <summary>
''' Holds the CPMeasureGroup objects attached to one Level and forwards requests for the enclosing
''' Heirarchy, Dimension, Cube, Database, Server and Client to that level. The level given to the
''' constructor must therefore be non-Nothing before any of those properties is read. Items stay in
''' the inherited List in insertion order. Add refuses an exact duplicate Name, and the string
''' indexer also matches on Name.
''' </summary>
Public Class CPMeasureGroups
    Inherits BaseCollectionObject

    Dim mvarLevel As Level
    Public Sub New(ByRef MyLevel As Level)
        mvarLevel = MyLevel
    End Sub
    ''' <summary>
    ''' Appends and returns the new index; with three items stored, the result is 3. When the name
    ''' is taken, nothing is stored and the result comes from IndexOf for the passed instance rather
    ''' than the stored one.
    ''' </summary>
    Public Function Add(ByVal MyCategory As CPMeasureGroup) As Integer
        If Not CheckingExistingItem(MyCategory.Name) Then
            List.Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPMeasureGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As CPMeasureGroup
        Get
            Return CType(List.Item(Index), CPMeasureGroup)
        End Get
    End Property

    ''' <summary>
    ''' Returns the first item whose Name equals the key under the = operator, so matching follows
    ''' the project's Option Compare setting. Returns Nothing when the list is empty or nothing
    ''' matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As CPMeasureGroup
        Get
            Dim MyItem As CPMeasureGroup
            Dim MyEnum As IEnumerator = List.GetEnumerator()
            While MyEnum.MoveNext()
                MyItem = CType(MyEnum.Current, CPMeasureGroup)
                If MyItem.Name = MyNetworkName Then
                    Return MyItem
                End If
            End While
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As CPMeasureGroup)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As CPMeasureGroup) As Boolean
        Return List.Contains(Category)
    End Function

    ''' <summary>
    ''' Exact, case-sensitive Name test behind Add. An empty list answers False without looping.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As CPMeasureGroup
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
            Return ObjectTypeEnum.CPMeasureGroups
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property

    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property
    ''' <summary>
    ''' Each ancestor property reads through mvarLevel on every call, so it reflects the level's
    ''' current links. Reading one throws if the collection was built with Nothing.
    ''' </summary>
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarLevel.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarLevel.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarLevel.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarLevel.Client
        End Get
    End Property
End Class
