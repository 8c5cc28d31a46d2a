' A list of range rows that can skip duplicate rows when adding and finds a row by its joined
' unique name. LastSortedCol records a column index, starting at -1, for callers that track sort
' state. The list itself does not read it.
Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangeRowsStatic
Inherits List(Of RangeRowStatic)

#Region "   Class variables   "

    Private mvarLastSortedCol As Integer = -1

#End Region

#Region "   Public   "
    Public Property LastSortedCol() As Integer
        Get
            Return mvarLastSortedCol
        End Get
        Set(ByVal Value As Integer)
            mvarLastSortedCol = Value
        End Set
    End Property

    ''' <summary>
    ''' With MyCheckUniqueName set, a row whose UniqueName already exists is not added, and the
    ''' existing row is returned instead, so callers should keep using the returned row. Otherwise
    ''' the row is appended even if a duplicate exists.
    ''' </summary>
    Public Overloads Function Add(ByVal MyCategory As RangeRowStatic, ByVal MyCheckUniqueName As Boolean) As RangeRowStatic

        If MyCheckUniqueName Then
            If CheckingExistingItem(MyCategory) = False Then
                Me.Insert(Me.Count, MyCategory)
                Return Me(Me.Count - 1)
            Else
                Return Me(MyCategory.UniqueName)
            End If
        Else
            Me.Insert(Me.Count, MyCategory)
            Return Me(Me.Count - 1)
        End If

    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim Mycount As Integer
        Mycount = Me.Count
        If Mycount <= 0 Then Return Nothing
        For Myindex As Integer = 0 To Mycount - 1
            If Me(Myindex).UniqueName.Equals(Key) = True Then
                Return True
            End If
        Next
        Return False

    End Function

    Private Function CheckingExistingItem(ByVal MyCategory As RangeRowStatic) As Boolean
        Dim Mycount As Integer
        Mycount = Me.Count
        ' Return Nothing becomes False here, so the first row is always added.
        If Mycount <= 0 Then Return Nothing
        For Myindex As Integer = 0 To Mycount - 1
            If Me(Myindex).UniqueName.Equals(MyCategory.UniqueName) = True Then
                Return True
            End If
        Next
        Return False

    End Function

    Default Public Overloads ReadOnly Property Item(ByVal Mykey As String) As RangeRowStatic
        Get
            Dim Mycount As Integer
            Mycount = Me.Count
            ' Case-sensitive linear scan in which the first row with a matching key wins.
            If Mycount <= 0 Then Return Nothing
            For Myindex As Integer = 0 To Mycount - 1
                Dim X As RangeRowStatic = Me(Myindex)
                If X.UniqueName.Equals(Mykey) Then
                    Return Me(Myindex)
                End If
            Next
            Return Nothing
        End Get
    End Property

#End Region

End Class

End Namespace
