''' <summary>
''' Keeps named query expressions, each tagged with a QueryWithTypeEnum kind, together with an
''' ordered collection of them. Each QueryWithMember carries a name, a unique name, an expression
''' cleaned of leading spaces, line breaks and tabs, and a kind that starts as QWT_UNKNOWN.
''' QueryWithMembers keeps entries in insertion order, can refuse a second entry with the same
''' UniqueName, and looks entries up by index or by UniqueName. ItemsByQueryWithType filters entries
''' into a new collection by kind, and the IsWith...Present functions report whether any entry of a
''' given kind exists.
''' </summary>
Public Class QueryWithMember
    ''' <summary>
    ''' Fields start as empty strings rather than Nothing, so reading a property before it is set
    ''' gives "".
    ''' </summary>
    Private mvarName As String = ""
    Private mvarUniqueName As String = ""
    Private mvarExpression As String = ""
    Private mvarQueryWithType As QueryWithTypeEnum = QueryWithTypeEnum.QWT_UNKNOWN

    Public Property Name() As String
        Get
            Return mvarName
        End Get
        Set(ByVal value As String)
            mvarName = value
        End Set
    End Property

    Public Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
        Set(ByVal value As String)
            mvarUniqueName = value
        End Set
    End Property

    Public Property Expression() As String
        Get
            Return mvarExpression
        End Get
        Set(ByVal value As String)
            ' A Nothing or empty value is ignored and the previous expression is kept, so the
            ' expression cannot be cleared through this setter.
            If Not String.IsNullOrEmpty(value) Then

                mvarExpression = value

                ' VB Trim removes only spaces, so line-break and tab tokens go through
                ' CommonRoutines.StripLeadingTokens one at a time, in this order: the CR LF pair,
                ' CR, LF, CR again, then tab.
                mvarExpression = Trim(mvarExpression)
                mvarExpression = CommonRoutines.StripLeadingTokens(mvarExpression, vbCrLf)
                mvarExpression = CommonRoutines.StripLeadingTokens(mvarExpression, vbCr)
                mvarExpression = CommonRoutines.StripLeadingTokens(mvarExpression, vbLf)
                mvarExpression = CommonRoutines.StripLeadingTokens(mvarExpression, vbCr)
                mvarExpression = CommonRoutines.StripLeadingTokens(mvarExpression, vbTab)
                ' Trims again to drop spaces that sat behind the stripped tokens.
                mvarExpression = Trim(mvarExpression)

            End If
        End Set
    End Property

    Public Property QueryWithType() As QueryWithTypeEnum
        Get
            Return mvarQueryWithType
        End Get
        Set(ByVal value As QueryWithTypeEnum)
            mvarQueryWithType = value
        End Set
    End Property
End Class

''' <summary>
''' Built on CollectionBase, so List and Count come from the framework base class and entries keep
''' the order in which they were added or inserted.
''' </summary>
Public Class QueryWithMembers
    Inherits System.Collections.CollectionBase
    Private mvarShortTooltip As String = ""

#Region "insert remove etc."
    ' #############################################################################################
    ' #
    ' # Add
    ' #
    ' #############################################################################################
    ' # Registra a Number oggetto
    ' #############################################################################################
    Public Function Add(ByVal MyCategory As QueryWithMember, Optional ByVal MyCheckUniqueName As Boolean = False) As Integer
        ' With MyCheckUniqueName False, the default, the entry is appended with no duplicate test.
        ' With True, an entry whose UniqueName is already present is not added, and the existing
        ' entry's index is returned.
        If MyCheckUniqueName Then
            ' --- check esistenza elemento
            If Not Me.CheckingExistingItem(MyCategory.UniqueName) Then
                Insert(List.Count, MyCategory)
                ' --- ritorno la nuova posizione
                Return List.Count - 1
            Else
                ' --- ritorno l'attuale posizione dell'elemento
                Return IndexOf(Me.Item(MyCategory.UniqueName))
            End If
        Else
            Insert(List.Count, MyCategory)
            ' --- ritorno la nuova posizione
            Return List.Count - 1
        End If
    End Function


    ' #############################################################################################
    ' #
    ' # Insert
    ' #
    ' #############################################################################################
    ' # Registra a Number oggetto
    ' #############################################################################################
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryWithMember)
        ' MyIndex may range from 0 to Count; any other value makes CollectionBase throw
        ' ArgumentOutOfRangeException.
        List.Insert(MyIndex, MyCategory)
    End Sub

    Default Public ReadOnly Property Item(ByVal MyIndex As Integer) As QueryWithMember
        Get
            ' An index past the end gives Nothing instead of an exception, but a negative index
            ' still reaches the list, which throws.
            If MyIndex > Count - 1 Then
                Return Nothing
            Else
                Return DirectCast(List(MyIndex), QueryWithMember)
            End If
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryWithMember
        Get
            If Count > 0 Then
                For intCount As Integer = 0 To Count - 1
                    Dim MyItems As QueryWithMember = Me.Item(intCount)
                    ' Returns the first entry whose UniqueName matches by ordinal, case-sensitive
                    ' Equals, or Nothing when none does; an entry whose UniqueName is Nothing
                    ' throws.
                    If MyItems.UniqueName.Equals(Mykey) Then
                        Return MyItems
                    End If
                Next
            End If
            Return Nothing
        End Get
    End Property

    ' #############################################################################################
    ' #
    ' # Remove
    ' #
    ' #############################################################################################
    ' # Cancella una Risx
    ' #############################################################################################
    Public Sub Remove(ByVal Category As QueryWithMember)
        ' Remove, Contains and IndexOf match by object reference, since QueryWithMember does not
        ' override Equals. A different instance with the same UniqueName is not found, IndexOf
        ' then returns -1, and CollectionBase's Remove throws ArgumentException.
        MyBase.List.Remove(Category)
    End Sub

    ' #############################################################################################
    ' #
    ' # Contains 
    ' #
    ' #############################################################################################
    ' # controlla l'esistenza dell'oggetto 
    ' #############################################################################################
    Public Function Contains(ByVal Category As QueryWithMember) As Boolean
        Return List.Contains(Category)
    End Function

    ' #############################################################################################
    ' #
    ' # IndexOf ritorna la posizione nella collection
    ' #
    ' #############################################################################################
    Public Function IndexOf(ByVal Category As QueryWithMember) As Integer
        Return List.IndexOf(Category)
    End Function

    ' #############################################################################################
    ' #
    ' # checks whether the provided key exist within the collection
    ' #
    ' #############################################################################################
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        ' Applies the same ordinal UniqueName test as the string Item; within this class only Add
        ' calls it.
        If Count > 0 Then
            For intCount As Integer = 0 To Count - 1
                Dim MyItems As QueryWithMember = Me.Item(intCount)
                If MyItems.UniqueName.Equals(Key) Then
                    Return True
                End If
            Next
        End If
        Return False
    End Function

    Public Function ItemsByQueryWithType(Optional ByVal MyQueryWithType As QueryWithTypeEnum = QueryWithTypeEnum.QWT_UNKNOWN) As QueryWithMembers
        ' The result is a new collection holding the same QueryWithMember objects, not copies, so
        ' editing an entry through it edits this collection's entry too. Order is kept, and
        ' duplicates are kept because Add runs without the UniqueName check. With the default
        ' argument, only entries still marked QWT_UNKNOWN are returned.
        Dim MyQueryWithMembers As New QueryWithMembers
        If Count <= 0 Then Return MyQueryWithMembers
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = MyQueryWithType Then
                MyQueryWithMembers.Add(MyQueryWithMember)
            End If
        Next
        Return MyQueryWithMembers
    End Function


#End Region

    Public Function IsWithMeasurePresent() As Boolean
        ' Each of the five kind checks walks the entries in order and stops at the first entry of
        ' its kind; an empty collection gives False.
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.QWT_MEASURE Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsWithMemberPresent() As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.QWT_MEMBER Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsWithSetPresent() As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.QWT_SET Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsWithCachePresent() As Boolean
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.QWT_CACHE Then
                Return True
            End If
        Next
        Return False
    End Function

    Public Function IsWithCellCalculationPresent() As Boolean
        ' Last of the kind checks, testing for QWT_CELL_CALCULATION; entries still marked
        ' QWT_UNKNOWN make none of the five checks return True.
        If Count <= 0 Then Return False
        For i As Integer = 0 To Count - 1
            Dim MyQueryWithMember As QueryWithMember = Me(i)
            If MyQueryWithMember.QueryWithType = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryWithTypeEnum.QWT_CELL_CALCULATION Then
                Return True
            End If
        Next
        Return False
    End Function

End Class
