' Typed list of Manager4Repository objects over CollectionBase. It has the same append, lookup and
' duplicate-check pattern as the folder list. Lookups by key scan the list in order and compare
' DisplayLocation with case-sensitive String.Equals, so the first matching entry wins.
Namespace GarroTix.CubePlayer.Viewer

    Public Class Manager4Repositories
        Inherits System.Collections.CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' With MyCheck, an item whose DisplayLocation is already listed is not added. The result
        ''' is then the position of the item that holds that location. Without MyCheck, duplicates are allowed.
        ''' </summary>
        Public Function Add(ByVal MyCategory As GarroTix.Compatibility.Manager4Repository, Optional ByVal MyCheck As Boolean = True) As Integer
            If MyCheck Then
                If Not CheckingExistingItem(MyCategory.DisplayLocation) Then
                    Insert(List.Count, MyCategory)
                    Return List.Count - 1
                Else
                    ' The stored entry is looked up by path, so the index points to the item
                    ' already held rather than to the argument.
                    Return List.IndexOf(Me(MyCategory.DisplayLocation))
                End If
            Else
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As GarroTix.Compatibility.Manager4Repository)
            List.Insert(MyIndex, MyCategory)
        End Sub

        ''' <summary>
        ''' CollectionBase throws ArgumentOutOfRangeException for an index outside 0 to Count - 1.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Index As Integer) As GarroTix.Compatibility.Manager4Repository
            Get
                Return DirectCast(List(Index), GarroTix.Compatibility.Manager4Repository)
            End Get
        End Property

        ''' <summary>
        ''' Returns Nothing when no entry has the key; a stored item whose DisplayLocation is
        ''' Nothing makes the scan throw.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As GarroTix.Compatibility.Manager4Repository
            Get
                Dim i As Integer
                Dim myRepository As GarroTix.Compatibility.Manager4Repository
                If Count <= 0 Then
                    Return Nothing
                Else
                    For i = 0 To Count - 1
                        myRepository = Item(i)
                        If myRepository.DisplayLocation.Equals(Mykey) Then Return myRepository
                    Next
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' CollectionBase raises ArgumentException when the repository is not in the list.
        ''' </summary>
        Public Sub Remove(ByVal Category As GarroTix.Compatibility.Manager4Repository)
            List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As GarroTix.Compatibility.Manager4Repository) As Boolean
            Return List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As GarroTix.Compatibility.Manager4Repository) As Integer
            Return List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Friend helper behind Add's duplicate check. It uses the same matching as the string
        ''' indexer but returns only whether a match exists.
        ''' </summary>
        Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim i As Integer
            Dim myRepository As GarroTix.Compatibility.Manager4Repository
            If Count <= 0 Then
                Return False
            Else
                For i = 0 To Count - 1
                    myRepository = Item(i)
                    If myRepository.DisplayLocation.Equals(Key) Then Return True
                Next
                Return False
            End If
        End Function

    End Class

End Namespace
