' Serializable list of QueryException rules with lookup by position or by ItemName, which reports
' its object type and module name to the base collection. Add appends only names not yet present,
' as decided by CheckingExistingItem; Insert and Remove act on the list without checks.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

<Serializable()> _
Public Class QueryExceptions
    Inherits BaseCollectionObject
    Public Sub New()
        MyBase.New()
    End Sub
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.QueryExceptions
        End Get
    End Property
    ''' <summary>
    ''' Taken from the runtime type, so a derived collection reports its own class name.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.Name
        End Get
    End Property
    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryException
        Get
            Return CType(List.Item(MyIndex), QueryException)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal MyItemName As String) As QueryException
        Get
            Dim mvarSearchObject As QueryException
            For Each mvarSearchObject In List
                If mvarSearchObject.ItemName = MyItemName Then Return mvarSearchObject
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' A new name is appended and its index returned, e.g. 0 for the first rule; a known name adds
    ''' nothing and returns MyBase.IndexOf of the passed rule.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryException) As Integer
        If CheckingExistingItem(MyCategory.ItemName) = False Then
            Call Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else : Return MyBase.IndexOf(MyCategory)
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryException)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Sub Remove(ByVal MyCategory As QueryException)
        List.Remove(MyCategory)
    End Sub

    Public Shadows Function Contains(ByVal MyCategory As QueryException) As Boolean
        Return MyBase.List.Contains(MyCategory)
    End Function

    ''' <summary>
    ''' Ordinal, case-sensitive match via String.Equals; an empty list returns False without
    ''' looping.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim mvarCounter As Integer
        If Count <= 0 Then Return False
        For mvarCounter = 0 To Count - 1
            If Item(mvarCounter).ItemName.Equals(Key) = True Then Return True
        Next
        Return False
    End Function
End Class
