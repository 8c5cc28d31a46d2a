' Keeps an ordered list of catalog folders that can also be found by their DisplayLocation text.
' Add appends a folder and returns its position. When asked to check first, Add uses
' CheckingExistingItem to skip a folder whose DisplayLocation is already present. The string
' indexer runs the same linear, case-sensitive scan and returns the first match.
Namespace GarroTix.CubePlayer.Viewer
    Public Class CPCatalogFolders
        Inherits List(Of CPCatalogFolder)
        Public Function Add(ByVal MyCategory As CPCatalogFolder, ByVal MyCheck As Boolean) As Integer
            If MyCheck = True Then
                If CheckingExistingItem(MyCategory.DisplayLocation) = False Then
                    ' Inserting at Count appends, so Count - 1 afterwards is the new folder's
                    ' index; with two folders stored the result is 2.
                    Insert(Me.Count, MyCategory)
                    Return Count - 1
                Else
                    Return Me.IndexOf(MyCategory)
                End If
            Else
                Insert(Me.Count, MyCategory)
                Return Count - 1
            End If
        End Function
        ''' <summary>
        ''' Yields Nothing on an empty list or when no DisplayLocation matches.
        ''' </summary>
        Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CPCatalogFolder
            Get
                Dim I As Integer
                Dim ExistingItem As CPCatalogFolder
                If Count > 0 Then
                    For I = 0 To Count - 1
                        ExistingItem = Me(I)
                        If ExistingItem.DisplayLocation.Equals(Mykey) Then
                            Return ExistingItem
                        End If
                    Next I
                    Return Nothing
                Else
                    Return Nothing
                End If
            End Get
        End Property
        Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim I As Integer
            Dim ExistingCatalog As CPCatalogFolder

            If Count > 0 Then
                For I = 0 To Count - 1
                    ExistingCatalog = Me(I)
                    If ExistingCatalog.DisplayLocation.Equals(Key) Then
                        Return True
                    End If
                Next I
                Return False
            Else
                Return False
            End If

        End Function
    End Class
End Namespace
