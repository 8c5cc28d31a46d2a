''' <summary>
''' Holds hierarchies keyed by UniqueName and reports how many are in use. Add skips a hierarchy
''' whose UniqueName already appears, compared case-sensitively, and returns the stored one's index,
''' while the string indexer matches names ignoring case. AvailableCount walks each hierarchy's
''' ParserMembers on every read, whereas IncludedCount is only a stored number that callers set;
''' nothing here keeps the two in step.
''' </summary>
Public Class ParserHeirarchies
    Inherits CollectionBase

    ''' <summary>
    ''' Starts at zero and changes only through the IncludedCount setter.
    ''' </summary>
    Private mvarIncludedCount As Integer = 0

    Public Property IncludedCount() As Integer
        Get
            Return mvarIncludedCount
        End Get
        Set(ByVal value As Integer)
            mvarIncludedCount = value
        End Set
    End Property

    Public ReadOnly Property AvailableCount() As Integer
        Get
            Dim i As Integer = 0
            Dim IsheirarchyIncluded As Boolean = False
            ' Counts each hierarchy that has at least one member with IsIncluded set; for example,
            ' members flagged (no, yes, yes), (no) and (yes) give 2.
            For Each mHeirarchy As ParserHeirarchy In Me
                IsheirarchyIncluded = False
                For Each mMember As ParserMember In mHeirarchy.ParserMembers
                    If mMember.IsIncluded Then
                        i += 1
                        IsheirarchyIncluded = True
                        ' Leaving the inner loop after the first included member keeps a hierarchy
                        ' from being counted more than once.
                        Exit For
                    End If
                Next
            Next
            Return i
        End Get
    End Property

    Public Function Add(ByVal MyCategory As ParserHeirarchy) As Integer
        If Not CheckingExistingItem(MyCategory.UniqueName) Then
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        Else
            ' The existence check and this loop use the same exact comparison, so a duplicate
            ' always finds its index here.
            For i As Integer = 0 To Count - 1
                If Item(i).UniqueName.Equals(MyCategory.UniqueName) Then Return i
            Next
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ParserHeirarchy)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As ParserHeirarchy
        Get
            Return CType(List.Item(Index), ParserHeirarchy)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As ParserHeirarchy
        Get
            Dim i As Integer
            Dim Category As ParserHeirarchy

            If Count <= 0 Then
                Return Nothing
            Else
                For i = 0 To Count - 1
                    Category = Item(i)
                    ' Both sides are upper-cased, so this lookup ignores case, unlike the
                    ' duplicate check used by Add.
                    If Category.UniqueName.ToUpper.Equals(Mykey.ToUpper) Then
                        Return Category
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As ParserHeirarchy)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ParserHeirarchy) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As ParserHeirarchy) As Integer
        Return List.IndexOf(Category)
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        Dim mCategory As ParserHeirarchy
        If Count <= 0 Then
            Return False
        Else
            For i = 0 To Count - 1
                mCategory = Item(i)
                If mCategory.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

End Class
