''' <summary>
''' Collects the Connection objects owned by one Client, keyed by DisplayName rather than by a Name.
''' Add appends only when no stored connection has exactly the same DisplayName. The string indexer
''' returns the first connection with a matching DisplayName. Client hands back the owner given to
''' the constructor.
''' </summary>
Public Class Connections
    Inherits BaseCollectionObject

    Dim mvarClient As Client

    Public Sub New(ByRef MyClient As Client)
        mvarClient = MyClient
    End Sub
    ''' <summary>
    ''' A duplicate DisplayName stores nothing, and the returned index then comes from IndexOf for
    ''' the passed object. A new entry returns Count - 1, e.g. 0 for the first connection.
    ''' </summary>
    Public Function Add(ByVal MyCategory As Connection) As Integer
        If Not CheckingExistingItem(MyCategory.DisplayName) Then
            List.Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            Return IndexOf(MyCategory)
        End If
    End Function
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Connection)
        List.Insert(MyIndex, MyCategory)
    End Sub
    Default Public ReadOnly Property Item(ByVal Index As Integer) As Connection
        Get
            Return CType(List.Item(Index), Connection)
        End Get
    End Property
    ''' <summary>
    ''' Compares DisplayName with =, so matching follows the project's Option Compare setting.
    ''' Returns Nothing when nothing matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Connection
        Get
            Dim MyItem As Connection
            Dim MyEnum As IEnumerator = List.GetEnumerator()
            While MyEnum.MoveNext()
                MyItem = CType(MyEnum.Current, Connection)
                If MyItem.DisplayName = MyNetworkName Then
                    Return MyItem
                End If
            End While
            Return Nothing
        End Get
    End Property
    Public Sub Remove(ByVal Category As Connection)
        List.Remove(Category)
    End Sub
    Public Function Contains(ByVal Category As Connection) As Boolean
        Return List.Contains(Category)
    End Function
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        Else
            Dim counter As Integer
            Dim itemCategory As Connection
            For counter = 0 To Me.Count - 1
                itemCategory = Me.Item(counter)
                If itemCategory.DisplayName.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Connections
        End Get
    End Property
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarClient
        End Get
    End Property
End Class
