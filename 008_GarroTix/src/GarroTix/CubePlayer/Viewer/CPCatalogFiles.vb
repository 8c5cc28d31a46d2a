Option Explicit Off
Option Strict On

Namespace GarroTix.CubePlayer.Viewer
Public Class CPCatalogFiles
    Inherits System.Collections.Generic.List(Of CPCatalogFile)

    Public Overloads Function Add(ByVal MyCategory As CPCatalogFile, ByVal MyCheck As Boolean) As Integer
        If MyCheck Then
            If Not CheckingExistingItem(MyCategory.DisplayFile) Then
                ' Inserting at Count appends, so the new index is Count - 1.
                Me.Insert(Me.Count, MyCategory)
                Return Me.Count - 1
            Else
                ' When the display name already exists, nothing is added; the index is that of
                ' the existing entry found by its display name.
                Return IndexOf(Me.Item(MyCategory.DisplayFile))
            End If
        Else
            Me.Insert(Me.Count, MyCategory)
            Return Me.Count - 1
        End If
    End Function

    ''' <summary>
    ''' Returns the first entry whose display name matches exactly and case-sensitively, or Nothing.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As CPCatalogFile
        Get
            If Me.Count <= 0 Then Return Nothing
            Dim bCategorie As CPCatalogFile
            For nItem As Integer = 0 To Me.Count - 1
                bCategorie = Me(nItem)
                If bCategorie.DisplayFile.Equals(Mykey) Then Return bCategorie
            Next nItem
            Return Nothing
        End Get
    End Property

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        'This function checks whether the key of a category already exists in the list
        If Me.Count <= 0 Then Return False
        Dim bCategorie As CPCatalogFile
        For nItem As Integer = 0 To Me.Count - 1
            bCategorie = Me(nItem)
            If bCategorie.DisplayFile.Equals(Key) Then Return True
        Next
        Return False
    End Function

End Class
End Namespace
