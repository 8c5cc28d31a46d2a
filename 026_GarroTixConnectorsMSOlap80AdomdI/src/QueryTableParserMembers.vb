' Three containers of QueryTableParserMember objects that differ in their base collection: a
' CollectionBase wrapper, a generic List and a SortedDictionary keyed by string. The two list-like
' classes share the same logic. Add can skip members whose UniqueName is already present.
' GetHeirarchyCommand joins member unique names into a "|"-marked, comma-separated set string,
' optionally swapping one member for a Descendants call at a given level. ShortTooltip groups
' captions into Rows and Cols blocks and caches the text after it is first built.
Imports AS_Server = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
''' <summary>
''' Items live in the inherited List, and every accessor below goes through it, so order is
''' insertion order.
''' </summary>
Public Class QueryTableParserMembers2
    Inherits CollectionBase

    ''' <summary>
    ''' Tooltip cache. Once it is non-empty it is returned as is, even if members are later added or
    ''' removed.
    ''' </summary>
    Dim mvarShortTooltip As String = ""
    Protected mvarTag As Object = Nothing

    ''' <summary>
    ''' Returns the index of the stored member. With the unique check on, a duplicate UniqueName is
    ''' not added and the index of the existing member is returned instead.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryTableParserMember, Optional ByVal MyCheckUniqueName As Boolean = False) As Integer
        If MyCheckUniqueName Then
            If Not CheckingExistingItem(MyCategory.UniqueName) Then
                Me.Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                ' Finds the existing member by its case-sensitive UniqueName through the string
                ' indexer, then reports that member's position.
                Return Me.IndexOf(Me.Item(MyCategory.UniqueName))
            End If
        Else
            Me.Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If
    End Function

    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTableParserMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Default ReadOnly Property Item(ByVal MyIndex As Integer) As QueryTableParserMember
        Get
            ' An index past the end gives Nothing rather than an exception. A negative index still
            ' reaches List.Item.
            If MyIndex > Count - 1 Then Return Nothing
            Return List.Item(MyIndex)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan that returns the first member whose UniqueName matches exactly, comparing with
    ''' case. Gives Nothing when there is no match or the list is empty.
    ''' </summary>
    Public Default ReadOnly Property Item(ByVal Mykey As String) As QueryTableParserMember
        Get
            If Count <= 0 Then Return Nothing
            For I = 0 To Count - 1
                Dim nQueryTableParserMember = Item(I)
                If nQueryTableParserMember.UniqueName.Equals(Mykey) Then Return nQueryTableParserMember
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As QueryTableParserMember)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryTableParserMember) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryTableParserMember) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Same case-sensitive match as the string indexer, but it only reports whether a match exists.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For I = 0 To Count - 1
            Dim nQueryTableParserMember = Item(I)
            If nQueryTableParserMember.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function

    Public ReadOnly Property ShortTooltip() As String
        Get
            ' The text is built only while the cache is empty. An empty collection leaves it
            ' empty, so the build is tried again on a later call.
            If mvarShortTooltip = "" Then
                If Count > 0 Then
                    Dim nRows_Tooltip As String = ""
                    Dim nCols_Tooltip As String = ""
                    For I = 0 To Count - 1
                        Dim nQueryTableParserMember = Item(I)
                        With nQueryTableParserMember
                            ' Only members on the Rows or Columns axis are listed. Members on any
                            ' other axis add nothing.
                            Select Case .TableAxisIndex
                                Case TableAxisIndexEnum.Rows
                                    nRows_Tooltip &= .Caption & "|"
                                Case TableAxisIndexEnum.Columns
                                    nCols_Tooltip &= .Caption & "|"
                            End Select
                        End With
                    Next
                    If nRows_Tooltip <> "" Then
                        ' Drops the trailing "|". For example, "North|South|" becomes
                        ' "North|South", then "Rows : North|South", and the Replace turns each
                        ' remaining "|" into a line break followed by 12 spaces.
                        nRows_Tooltip = Left(nRows_Tooltip, nRows_Tooltip.Length - 1)
                        nRows_Tooltip = "Rows : " & nRows_Tooltip
                        nRows_Tooltip = Replace(nRows_Tooltip, "|", vbCrLf & Space(12))

                        ' Each block ends with a line break, so a Rows block is always followed by
                        ' a Cols block on a new line.
                        mvarShortTooltip &= nRows_Tooltip & vbCrLf
                    End If
                    If nCols_Tooltip <> "" Then
                        nCols_Tooltip = Left(nCols_Tooltip, nCols_Tooltip.Length - 1)
                        nCols_Tooltip = "Cols : " & nCols_Tooltip
                        nCols_Tooltip = Replace(nCols_Tooltip, "|", vbCrLf & Space(12))
                        mvarShortTooltip &= nCols_Tooltip & vbCrLf
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Free slot for caller data. Nothing in this class reads it.
    ''' </summary>
    Public Overridable Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal Value As Object)
            mvarTag = Value
        End Set
    End Property

    ''' <summary>
    ''' Joins unique names with ",|". For members [A].[x] and [A].[y] the result is
    ''' "[A].[x],|[A].[y]|", or "{|[A].[x],|[A].[y]|}" with set brackets. An empty collection gives
    ''' String.Empty.
    ''' </summary>
    Public Function GetHeirarchyCommand(Optional ByVal MyIncludeSetBrackets As Boolean = False) As String
        Dim nCommand As String = String.Empty
        If Count <= 0 Then Return nCommand
        For Each nQueryTableParserMember As QueryTableParserMember In Me
            If Not nCommand.Equals(String.Empty) Then nCommand &= ",|"
            nCommand &= nQueryTableParserMember.UniqueName
        Next
        If Not nCommand.Equals(String.Empty) Then
            If MyIncludeSetBrackets Then
                nCommand = "{|" & nCommand & "|}"
            Else
                nCommand &= "|"
            End If
        End If
        Return nCommand
    End Function


    ''' <summary>
    ''' Like the plain overload, but each member whose UniqueName equals the cell member's is
    ''' written as "Descendants ( name,levelUniqueName,SELF )". The result always ends with "|" and
    ''' never gets set brackets.
    ''' </summary>
    Public Function GetHeirarchyCommand(ByRef MyCellMember As QueryTableParserMember, ByRef MyLevel As AS_Server.Level) As String
        Dim nCommand As String = String.Empty
        If Count <= 0 Then Return nCommand
        For Each nQueryTableParserMember As QueryTableParserMember In Me
            If Not nCommand.Equals(String.Empty) Then nCommand &= ",|"
            ' The match is case-sensitive, and every duplicate entry with that name is replaced,
            ' not just the first.
            If nQueryTableParserMember.UniqueName.Equals(MyCellMember.UniqueName) Then
                nCommand &= "Descendants ( " & MyCellMember.UniqueName & "," & MyLevel.UniqueName & ",SELF )"
            Else
                nCommand &= nQueryTableParserMember.UniqueName
            End If
        Next
        If Not nCommand.Equals(String.Empty) Then nCommand &= "|"
        Return nCommand
    End Function

    ''' <summary>
    ''' Builds the List-based QueryTableParserMembers type. The new collection holds the same member
    ''' references, not copies, and can drop duplicates when asked.
    ''' </summary>
    Public Function Clone(Optional ByVal MyCheckUniqueName As Boolean = False) As QueryTableParserMembers
        Dim nResult As New QueryTableParserMembers
        If Count > 0 Then
            For Each nOldItem As QueryTableParserMember In Me
                nResult.Add(nOldItem, MyCheckUniqueName)
            Next
        End If
        Return nResult
    End Function
End Class


''' <summary>
''' Generic-list version of the same container. It adds unique-name handling, hierarchy command
''' strings and a cached tooltip on top of List.
''' </summary>
Public Class QueryTableParserMembers
    Inherits List(Of QueryTableParserMember)

    Dim mvarShortTooltip As String
    Dim mvarTag As Object

    ''' <summary>
    ''' Appends at the end and returns the new last index, with no duplicate check.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryTableParserMember) As Integer
        Me.Insert(Count, MyCategory)
        Return Count - 1
    End Function

    Public Function Add(ByVal MyCategory As QueryTableParserMember, ByVal MyCheckUniqueName As Boolean) As Integer
        If MyCheckUniqueName Then
            If Not CheckingExistingItem(MyCategory.UniqueName) Then
                Me.Insert(Count, MyCategory)
                Return Count - 1
            Else
                ' On a duplicate, returns the position of the first member with the same
                ' case-sensitive UniqueName. Nothing is inserted.
                Return Me.FindIndex(Function(x) x.UniqueName.Equals(MyCategory.UniqueName))
            End If
        Else
            Me.Insert(Count, MyCategory)
            Return Count - 1
        End If
    End Function

    ''' <summary>
    ''' Unlike CheckingExistingItem, this lookup ignores case by comparing upper-cased names. A name
    ''' differing only in case is therefore found here but still counts as new in Add.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal Mykey As String) As QueryTableParserMember
        Get
            If Count <= 0 Then Return Nothing
            For Each nQueryTableParserMember As QueryTableParserMember In Me
                If nQueryTableParserMember.UniqueName.ToUpper.Equals(Mykey.ToUpper) Then Return nQueryTableParserMember
            Next
            Return Nothing
        End Get
    End Property


    ''' <summary>
    ''' Case-sensitive existence test used by Add when the unique check is on.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        For Each nQueryTableParserMember As QueryTableParserMember In Me
            If nQueryTableParserMember.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function

    ''' <summary>
    ''' Same string format as in QueryTableParserMembers2: names joined by ",|", then either wrapped
    ''' in "{|...|}" or given a trailing "|".
    ''' </summary>
    Public Function GetHeirarchyCommand(Optional ByVal MyIncludeSetBrackets As Boolean = False) As String
        Dim nCommand As String = String.Empty
        If Count <= 0 Then Return nCommand
        For Each nQueryTableParserMember As QueryTableParserMember In Me
            If Not nCommand.Equals(String.Empty) Then nCommand &= ",|"
            nCommand &= nQueryTableParserMember.UniqueName
        Next
        If Not nCommand.Equals(String.Empty) Then
            If MyIncludeSetBrackets Then
                nCommand = "{|" & nCommand & "|}"
            Else
                nCommand &= "|"
            End If
        End If
        Return nCommand
    End Function


    ''' <summary>
    ''' Swaps each member matching the cell member's UniqueName for a Descendants call at the given
    ''' level's UniqueName, with SELF. All other names pass through unchanged.
    ''' </summary>
    Public Function GetHeirarchyCommand(ByRef MyCellMember As QueryTableParserMember, ByRef MyLevel As AS_Server.Level) As String
        Dim nCommand As String = String.Empty
        If Count <= 0 Then Return nCommand
        For Each nQueryTableParserMember As QueryTableParserMember In Me
            If Not nCommand.Equals(String.Empty) Then nCommand &= ",|"
            If nQueryTableParserMember.UniqueName.Equals(MyCellMember.UniqueName) Then
                nCommand &= "Descendants ( " & MyCellMember.UniqueName & "," & MyLevel.UniqueName & ",SELF )"
            Else
                nCommand &= nQueryTableParserMember.UniqueName
            End If
        Next
        If Not nCommand.Equals(String.Empty) Then nCommand &= "|"
        Return nCommand
    End Function

    ''' <summary>
    ''' Copies references into a new instance of this type, optionally skipping members whose
    ''' UniqueName repeats.
    ''' </summary>
    Public Function Clone(Optional ByVal MyCheckUniqueName As Boolean = False) As QueryTableParserMembers
        Dim nResult As New QueryTableParserMembers
        If Count > 0 Then
            For Each nOldItem As QueryTableParserMember In Me
                nResult.Add(nOldItem, MyCheckUniqueName)
            Next
        End If
        Return nResult
    End Function


    ReadOnly Property ShortTooltip() As String
        Get
            ' An empty list returns String.Empty without touching the cache, so the tooltip is
            ' built on the first call made while members exist.
            If Count <= 0 Then Return String.Empty
            ' IsNullOrEmpty covers the field's initial Nothing. After the first build, later
            ' member changes do not refresh the text.
            If String.IsNullOrEmpty(mvarShortTooltip) Then
                mvarShortTooltip = String.Empty
                Dim nRows_Tooltip As String = ""
                Dim nCols_Tooltip As String = ""
                For Each nQueryTableParserMember As QueryTableParserMember In Me
                    With nQueryTableParserMember
                        Select Case .TableAxisIndex
                            Case TableAxisIndexEnum.Rows
                                nRows_Tooltip &= .Caption & "|"
                            Case TableAxisIndexEnum.Columns
                                nCols_Tooltip &= .Caption & "|"
                        End Select
                    End With
                Next
                If nRows_Tooltip <> "" Then
                    ' As in the other class, the trailing "|" is cut before each separator becomes
                    ' a line break plus 12 spaces of indent.
                    nRows_Tooltip = Left(nRows_Tooltip, nRows_Tooltip.Length - 1)
                    nRows_Tooltip = "Rows : " & nRows_Tooltip
                    nRows_Tooltip = Replace(nRows_Tooltip, "|", vbCrLf & Space(12))

                    mvarShortTooltip &= nRows_Tooltip & vbCrLf
                End If
                If nCols_Tooltip <> "" Then
                    nCols_Tooltip = Left(nCols_Tooltip, nCols_Tooltip.Length - 1)
                    nCols_Tooltip = "Cols : " & nCols_Tooltip
                    nCols_Tooltip = Replace(nCols_Tooltip, "|", vbCrLf & Space(12))
                    mvarShortTooltip &= nCols_Tooltip & vbCrLf
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Holds any caller object. The class itself never uses it.
    ''' </summary>
    Public Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal Value As Object)
            mvarTag = Value
        End Set
    End Property

End Class

''' <summary>
''' Sorted by string key through SortedDictionary, and adds only a Tag slot for caller data.
''' </summary>
Public Class QueryTableParserMembers_Collection
    Inherits SortedDictionary(Of String, QueryTableParserMember)

    Dim mvarShortTooltip As String
    Dim mvarTag As Object

    Public Property Tag() As Object
        Get
            Return mvarTag
        End Get
        Set(ByVal Value As Object)
            mvarTag = Value
        End Set
    End Property
End Class
