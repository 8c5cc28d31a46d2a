''' <summary>
''' Presents the arguments of a parent ExpressionWithArguments whose runtime type exactly equals a
''' given type as an IList of Expression. It stores no items itself: Count, IndexOf and Item filter
''' the parent's current Arguments on every access, and the Item setter writes back into that list.
''' The object is also its own enumerator, with MoveNext skipping arguments of other types.
''' </summary>
Public Class GList
    Implements IList(Of Expression), IEnumerator(Of Expression)
    Private mvarParentExpression As ExpressionWithArguments
    ''' <summary>
    ''' Compared with GetType Is, so subclasses of this type never match.
    ''' </summary>
    Private mvarType As Type
    ''' <summary>
    ''' Cursor into the parent's raw Arguments, not the filtered view; -1 means before the first
    ''' item.
    ''' </summary>
    Private mvarIndex As Integer = -1
    Public ReadOnly Property Parent() As ExpressionWithArguments
        Get
            Return mvarParentExpression
        End Get
    End Property
    Sub New(ParentExpression As ExpressionWithArguments, ListType As System.Type)
        mvarParentExpression = ParentExpression
        mvarType = ListType
    End Sub
    Public Sub Add(item As Expression) Implements ICollection(Of Expression).Add
    End Sub

    Public Sub Clear() Implements ICollection(Of Expression).Clear
    End Sub

    Public Function Contains(item As Expression) As Boolean Implements ICollection(Of Expression).Contains
        Return item IsNot Nothing AndAlso item.GetType Is mvarType AndAlso mvarParentExpression.Arguments.Contains(item)
    End Function

    Public Sub CopyTo(array() As Expression, arrayIndex As Integer) Implements ICollection(Of Expression).CopyTo
    End Sub

    Public ReadOnly Property Count() As Integer Implements ICollection(Of Expression).Count

        Get
            Dim i As Integer = 0
            Dim A As Expression
            For Each A In mvarParentExpression.Arguments
                If A.GetType Is mvarType Then
                    i += 1
                End If
            Next A
            Return i
        End Get
    End Property

    Public ReadOnly Property IsReadOnly() As Boolean Implements ICollection(Of Expression).IsReadOnly
        Get
            Return False
        End Get
    End Property

    Public Function Remove(item As Expression) As Boolean Implements ICollection(Of Expression).Remove
        Return False
    End Function

    ''' <summary>
    ''' The index counts matching items only; for Arguments [word a, bracket, word b] with the
    ''' WordExpression type, IndexOf(b) is 1.
    ''' </summary>
    Public Function IndexOf(item As Expression) As Integer Implements IList(Of Expression).IndexOf
        Dim i As Integer = 0
        Dim E As Expression
        For Each E In mvarParentExpression.Arguments
            If E.GetType Is mvarType Then
                If E Is item Then
                    Return i
                End If
                i += 1
            End If
        Next E
        Return -1
    End Function

    Public Sub Insert(index As Integer, item As Expression) Implements IList(Of Expression).Insert
    End Sub

    ''' <summary>
    ''' Returns the index-th matching argument, or Nothing when index is out of range.
    ''' </summary>
    Public Default Property Item(index As Integer) As Expression Implements IList(Of Expression).Item
        Get
            Dim i As Integer
            Dim E As Expression
            For Each E In mvarParentExpression.Arguments
                If E.GetType Is mvarType Then
                    If i = index Then
                        Return E
                    End If
                    i += 1
                End If
            Next E
            Return Nothing
        End Get
        Set(value As Expression)
            ' Tracks the filtered index and the raw Position together so the value replaces the
            ' matching item in the parent's list; in the example above, setting Item(1) writes
            ' Arguments(2). An index with no match changes nothing.
            Dim i As Integer
            Dim Position As Integer
            Dim E As Expression
            For Each E In mvarParentExpression.Arguments
                If E.GetType Is mvarType Then
                    If i = index Then
                        mvarParentExpression.Arguments(Position) = value
                        Exit For
                    End If
                    i += 1
                End If
                Position += 1
            Next E

        End Set
    End Property

    Public Sub RemoveAt(index As Integer) Implements IList(Of Expression).RemoveAt
    End Sub

    ''' <summary>
    ''' Every call resets and returns this same object, so overlapping For Each loops over one GList
    ''' share one cursor.
    ''' </summary>
    Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
        Reset()
        Return Me
    End Function
    Public Function GetEnumerator1() As IEnumerator(Of Expression)
        Reset()
        Return Me
    End Function
    Private Function GetEnumerator2() As IEnumerator(Of Expression) Implements IEnumerable(Of Expression).GetEnumerator
        Return Me.GetEnumerator1
    End Function
    Public ReadOnly Property Current() As Expression Implements IEnumerator(Of Expression).Current
        Get
            Return mvarParentExpression.Arguments(mvarIndex)
        End Get
    End Property

    Private ReadOnly Property Current1() As Object Implements IEnumerator.Current
        Get
            Return mvarParentExpression.Arguments(mvarIndex)
        End Get
    End Property

    ''' <summary>
    ''' Skips non-matching arguments; Current then reads the parent's Arguments at this raw index.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        mvarIndex += 1
        Do While mvarIndex < mvarParentExpression.Arguments.Count
            If mvarParentExpression.Arguments(mvarIndex).GetType Is mvarType Then
                Exit Do
            End If
            mvarIndex += 1
        Loop
        Return mvarIndex < mvarParentExpression.Arguments.Count
    End Function

    Public Sub Reset() Implements IEnumerator.Reset
        mvarIndex = -1
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

End Class
