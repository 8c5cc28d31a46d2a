' Typed list of LocalRepositoryFolder objects over CollectionBase, used as a folder's subfolder
' cache. Entries are appended at the end and can be found by position or by exact DisplayLocation.
' The optional duplicate check in Add compares paths with case-sensitive String.Equals.
Namespace GarroTix.CubePlayer.Viewer

    Public Class LocalRepositoryFolders
        Inherits System.Collections.CollectionBase

        Public Sub New()
        End Sub

        ''' <summary>
        ''' For a path already listed, the result is IndexOf of the argument itself.
        ''' LocalRepositoryFolder does not override Equals, so this is -1 when the stored entry is a
        ''' different instance with the same path.
        ''' </summary>
        Public Function Add(ByVal MyCategory As LocalRepositoryFolder, Optional ByVal MyCheck As Boolean = True) As Integer
            If MyCheck Then
                If Not CheckingExistingItem(MyCategory.DisplayLocation) Then
                    Insert(List.Count, MyCategory)
                    Return List.Count - 1
                Else
                    Return IndexOf(MyCategory)
                End If
            Else
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            End If
        End Function

        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As LocalRepositoryFolder)
            List.Insert(MyIndex, MyCategory)
        End Sub

        Default Public ReadOnly Property Item(ByVal Index As Integer) As LocalRepositoryFolder
            Get
                Return DirectCast(List(Index), LocalRepositoryFolder)
            End Get
        End Property

        ''' <summary>
        ''' Returns the first folder whose path equals the key exactly, or Nothing; "C:\Repo" and
        ''' "c:\repo" do not match.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Mykey As String) As LocalRepositoryFolder
            Get
                Dim i As Integer
                Dim myFolder As LocalRepositoryFolder
                If Count <= 0 Then
                    Return Nothing
                Else
                    For i = 0 To Count - 1
                        myFolder = Item(i)
                        If myFolder.DisplayLocation.Equals(Mykey) Then Return myFolder
                    Next
                    Return Nothing
                End If
            End Get
        End Property

        ''' <summary>
        ''' CollectionBase raises ArgumentException when the folder is not in the list.
        ''' </summary>
        Public Sub Remove(ByVal Category As LocalRepositoryFolder)
            List.Remove(Category)
        End Sub

        Public Function Contains(ByVal Category As LocalRepositoryFolder) As Boolean
            Return List.Contains(Category)
        End Function

        Public Function IndexOf(ByVal Category As LocalRepositoryFolder) As Integer
            Return List.IndexOf(Category)
        End Function

        ''' <summary>
        ''' Friend helper behind Add's duplicate check. It uses the same matching as the string
        ''' indexer but returns only whether a match exists.
        ''' </summary>
        Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim i As Integer
            Dim myFolder As LocalRepositoryFolder
            If Count <= 0 Then
                Return False
            Else
                For i = 0 To Count - 1
                    myFolder = Item(i)
                    If myFolder.DisplayLocation.Equals(Key) Then Return True
                Next
                Return False
            End If
        End Function

    End Class

End Namespace
