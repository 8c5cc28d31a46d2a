' Holds the Server objects of one Client in the list of BaseCollectionObject and decides when a
' server counts as already present. Servers flagged IsOracle are keyed by NetworkName plus user,
' all others by NetworkName alone, both compared case-insensitively. Lookup by string uses only
' NetworkName.
Imports GarroTix.Connectors.MSOlap80.ADOMDConstants.Server

Public Class Servers
    Inherits BaseCollectionObject

    Private mvarClient As Client

    Public Sub New(ByRef MyClient As Client)
        mvarClient = MyClient
    End Sub

    Public Function Add(ByVal MyCategory As Server) As Integer

        ' Oracle servers branch off before the NetworkName-only check, so the same host with a
        ' different user can be added again.
        If MyCategory.IsOracle Then Return Add_Oracle(MyCategory)

        If Not CheckingExistingItem(MyCategory.NetworkName) Then
            Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
        Return Me.IndexOf(MyCategory)
        End If
    End Function

    Private Function Add_Oracle(ByVal MyCategory As Server) As Integer
        Dim key As String = MyCategory.NetworkName
        ' Key is NetworkName alone, or NetworkName followed by ";" and UserIDstring when UserID is
        ' not empty and NetworkName lacks "USER ID=" in any letter case; a NetworkName already
        ' carrying "User Id=..." is used as is.
        If MyCategory.UserID <> "" AndAlso Not MyCategory.NetworkName.ToUpper.Contains("USER ID=") Then key &= ";" & MyCategory.UserIDstring

        If Not CheckingExistingItem_Oracle(key) Then
            Insert(MyBase.List.Count, MyCategory)
            Return MyBase.List.Count - 1
        Else
            Return Me.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As Server)
        MyBase.List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As Server
        Get
            Return MyBase.List(Index)
        End Get
    End Property

    ''' <summary>
    ''' Case-insensitive NetworkName match returning the first hit, so with two Oracle servers on
    ''' the same NetworkName but different users only the earlier one is reachable here.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As Server
        Get
            Dim i As Server
            For Each i In MyBase.List
                If i.NetworkName.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Return i
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As Server)
        MyBase.List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As Server) As Boolean
        Return MyBase.List.Contains(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As Server = Item(i)
            If tmp.NetworkName.ToUpper.Equals(Key.ToUpper) Then Return True
        Next
        Return False
    End Function
   
    ''' <summary>
    ''' Rebuilds the same composite key for every listed server, Oracle or not, and compares
    ''' upper-cased strings, e.g. "DB1;" plus a UserIDstring matches "db1;" plus the same string in
    ''' another case.
    ''' </summary>
    Private Function CheckingExistingItem_Oracle(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim tmp As Server = Item(i)
            Dim s As String = tmp.NetworkName
            If tmp.UserID <> "" AndAlso Not tmp.NetworkName.ToUpper.Contains("USER ID=") Then s &= ";" & tmp.UserIDstring
            If s.ToUpper.Equals(Key.ToUpper) Then Return True
        Next
        Return False
    End Function

    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Servers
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
