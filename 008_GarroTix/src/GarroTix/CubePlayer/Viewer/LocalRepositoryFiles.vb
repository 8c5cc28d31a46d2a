' Keeps an ordered list of LocalRepositoryFile objects on top of CollectionBase; Add can refuse a
' second entry for the same DisplayFile, and the string indexer finds an item by that path.
Namespace GarroTix.CubePlayer.Viewer
Public Class LocalRepositoryFiles
    Inherits CollectionBase

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' With MyCheck, a path already present is not added again; the position of the item holding
    ''' it is returned. Without MyCheck, duplicates are allowed. New items always go to the end.
    ''' </summary>
    Public Function Add(ByVal MyCategory As LocalRepositoryFile, Optional ByVal MyCheck As Boolean = True) As Integer
        ' The duplicate test and the string indexer both use exact, case-sensitive Equals on
        ' DisplayFile, so the index returned is that of the first item with that path; a Nothing
        ' item throws here.
        If MyCheck Then
            If CheckingExistingItem(MyCategory.DisplayFile) = False Then
                Me.Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return List.IndexOf(Me(MyCategory.DisplayFile))
            End If
        Else
            Me.Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If
    End Function


    ''' <summary>
    ''' Has no range check of its own; the underlying list rejects an index outside 0 to Count.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As LocalRepositoryFile)
        List.Insert(MyIndex, MyCategory)
    End Sub


    Default Public ReadOnly Property Item(ByVal Index As Integer) As LocalRepositoryFile

        Get
            Return DirectCast(List.Item(Index), LocalRepositoryFile)
        End Get

    End Property

    ''' <summary>
    ''' Linear search that returns the first item whose DisplayFile equals the key exactly, or
    ''' Nothing if there is none.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As LocalRepositoryFile
        Get
            If Count <= 0 Then
                Return Nothing
            Else
                For i As Integer = 0 To Count - 1
                    Dim temp As LocalRepositoryFile = Item(i)
                    If temp.DisplayFile.Equals(Mykey) Then
                        Return temp
                    End If
                Next
                Return Nothing
            End If
        End Get
    End Property

    ''' <summary>
    ''' Remove, Contains and IndexOf compare items by reference, not by path, since
    ''' LocalRepositoryFile does not override Equals.
    ''' </summary>
    Public Sub Remove(ByVal Category As LocalRepositoryFile)
        List.Remove(Category)
    End Sub


    Public Function Contains(ByVal Category As LocalRepositoryFile) As Boolean
        Return List.Contains(Category)
    End Function


    Public Function IndexOf(ByVal Category As LocalRepositoryFile) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Uses the same match rule as the string indexer; being Friend, only code in the same assembly
    ''' can call it.
    ''' </summary>
    Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then
            Return False
        Else
            For i As Integer = 0 To Count - 1
                Dim temp As LocalRepositoryFile = Item(i)
                If temp.DisplayFile.Equals(Key) Then
                    Return True
                End If
            Next
            Return False
        End If
    End Function
End Class
End Namespace
