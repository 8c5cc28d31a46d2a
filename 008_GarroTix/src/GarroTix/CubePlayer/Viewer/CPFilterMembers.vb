' Keeps the members chosen for filtering, each tied to an OLAP Level, in a list that callers can
' search by unique name, check by dimension plus member key, or narrow to the user-defined members
' of one dimension or hierarchy. CPFilterMember holds the captions and the Level, and reads its
' hierarchy, dimension and a cached tooltip from that Level. CPFilterMembers wraps CollectionBase
' and sends every append through Insert at the end of the list. Duplicate checks scan the whole
' list, matching unique names exactly and member keys without regard to case within a dimension.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace GarroTix.CubePlayer.Viewer
Friend Class CPFilterMember

    Private mvarUniqueName As String = ""
    Private mvarCaption As String = ""
    Private mvarShortToolTip As String = ""
    Private mvarMemberKey As String = ""
    Private mvarLevel As Level = Nothing
    Private mvarIsUserDefined As Boolean = False

    ''' <summary>
    ''' Clone builds its blank copy through this constructor before filling in the fields.
    ''' </summary>
    Private Sub New()
        ' to avoid creation fom the outside of the class
    End Sub

    ''' <summary>
    ''' Copies all six fields, so the copy keeps the member key, the user-defined flag and any
    ''' tooltip already built.
    ''' </summary>
    Friend Function Clone() As CPFilterMember
        Clone = New CPFilterMember
        Clone.mvarUniqueName = mvarUniqueName
        Clone.mvarCaption = mvarCaption
        Clone.mvarShortToolTip = mvarShortToolTip
        Clone.mvarMemberKey = mvarMemberKey
        Clone.mvarLevel = mvarLevel
        Clone.mvarIsUserDefined = mvarIsUserDefined
    End Function

    ''' <summary>
    ''' The member key and user-defined flag start empty and False here, and callers set them
    ''' afterwards through their properties.
    ''' </summary>
    Public Sub New(ByVal MyUniqueName As String, _
        ByVal MyCaption As String, ByRef MyLevel As Level)

        Me.New()
        mvarUniqueName = MyUniqueName
        mvarCaption = MyCaption
        mvarLevel = MyLevel
    End Sub

    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property

    Public ReadOnly Property Caption() As String
        Get
            Return mvarCaption
        End Get
    End Property

    Public Property IsUserDefined() As Boolean
        Get
            Return mvarIsUserDefined
        End Get
        Set(ByVal Value As Boolean)
            mvarIsUserDefined = Value
        End Set
    End Property

    Public Property MemberKey() As String
        Get
            Return mvarMemberKey
        End Get
        Set(ByVal Value As String)
            mvarMemberKey = Value
        End Set
    End Property
    Public ReadOnly Property ShortToolTip() As String
        Get
            ' An empty string means the tooltip has not been built yet, so it is built on first
            ' read and then reused. Each of its four lines is a localized label, a colon and a
            ' value ending in a line break: the caption, the level caption, the hierarchy name and
            ' the dimension name. It needs a Level to be set.
            If mvarShortToolTip = String.Empty Then
                mvarShortToolTip &= My.Resources.CubePlayerLocalization.Z00114_NAME_CAPTION & ": " & Caption & vbCrLf
                mvarShortToolTip &= My.Resources.CubePlayerLocalization.Z00114_LEVEL & ": " & CType(Level, BaseOlapElement).Caption & vbCrLf
                mvarShortToolTip &= My.Resources.CubePlayerLocalization.Z00114_HIERARCHY & ": " & CType(Level.Heirarchy, BaseObject).Name & vbCrLf
                mvarShortToolTip &= My.Resources.CubePlayerLocalization.Z00114_DIMENSION & ": " & CType(Level.Dimension, BaseObject).Name & vbCrLf
            End If
            Return mvarShortToolTip
        End Get
    End Property
    Public ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property

    ''' <summary>
    ''' Hierarchy and dimension both come from the stored Level, so they need one to be set.
    ''' </summary>
    Public ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property

End Class


Friend Class CPFilterMembers
    Inherits CollectionBase

    ''' <summary>
    ''' With MyCheck, a member whose UniqueName already exists (compared case-sensitively) is not
    ''' added, and the index of the existing member is returned. Without MyCheck, the member is
    ''' always appended and duplicates are allowed. An append returns the new last index, so a list
    ''' of 3 returns 3.
    ''' </summary>
    Public Function Add(ByVal MyCategory As CPFilterMember, Optional ByVal MyCheck As Boolean = True) As Integer
        If MyCheck Then
            If Not CheckingExistingItem(MyCategory.UniqueName) Then
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                Return IndexOf(Item(MyCategory.UniqueName))
            End If
        Else
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If

    End Function
    Public Function AddbyMemberKey(ByVal MyCategory As CPFilterMember) As Integer
        ' A member with an empty key is always appended. Otherwise it counts as a duplicate when
        ' another member of the same dimension, compared by the dimension's unique name, has the
        ' same key ignoring case. For example, "abc" matches "ABC".
        If MyCategory.MemberKey <> "" Then
            If Not CheckingMemberKey(CType(MyCategory.Dimension, BaseObject).UniqueName, MyCategory.MemberKey) Then
                Insert(List.Count, MyCategory)
                Return List.Count - 1
            Else
                For KeyIndex As Integer = 0 To Count - 1
                    If CType(Item(KeyIndex).Dimension, BaseObject).UniqueName.Equals(CType(MyCategory.Dimension, BaseObject).UniqueName) AndAlso Item(KeyIndex).MemberKey.ToUpper.Equals(MyCategory.MemberKey.ToUpper) Then Return KeyIndex
                Next
                Return IndexOf(MyCategory)
            End If
        Else
            Insert(List.Count, MyCategory)
            Return List.Count - 1
        End If

    End Function

    ''' <summary>
    ''' Every add path ends here, so this is the one place where the inner list grows.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As CPFilterMember)

        List.Insert(MyIndex, MyCategory)

    End Sub


    Default Public ReadOnly Property Item(ByVal Index As Integer) As CPFilterMember

        Get
            Return CType(List(Index), CPFilterMember)
        End Get

    End Property


    ''' <summary>
    ''' Scans the list and returns the first member whose UniqueName equals the key exactly. It
    ''' returns Nothing when the list is empty or nothing matches.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As CPFilterMember
        Get
            If Count <= 0 Then Return Nothing
            Dim myItem As CPFilterMember
            Dim Key As Integer
            For Key = 0 To Count - 1
                myItem = Item(Key)
                If myItem.UniqueName.Equals(Mykey) Then Return myItem
            Next
            Return Nothing
        End Get

    End Property

    Public Sub Remove(ByVal Category As CPFilterMember)

        List.Remove(Category)

    End Sub


    Public Function Contains(ByVal Category As CPFilterMember) As Boolean

        Return List.Contains(Category)

    End Function

    Public Function IndexOf(ByVal Category As CPFilterMember) As Integer

        Return List.IndexOf(Category)

    End Function

    ''' <summary>
    ''' Uses the same exact match as the string indexer but reports only whether a match exists.
    ''' </summary>
    Friend Function CheckingExistingItem(ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim myItem As CPFilterMember
        Dim KeyIndex As Integer
        For KeyIndex = 0 To Count - 1
            myItem = Item(KeyIndex)
            If myItem.UniqueName.Equals(Key) Then Return True
        Next
        Return False
    End Function
    Friend Function CheckingMemberKey(ByVal MyUniqueName As String, ByVal Key As String) As Boolean
        If Count <= 0 Then Return False
        Dim myItem As CPFilterMember
        Dim KeyIndex As Integer
        For KeyIndex = 0 To Count - 1
            myItem = Item(KeyIndex)
            If CType(myItem.Dimension, BaseObject).UniqueName.Equals(MyUniqueName) AndAlso myItem.MemberKey.ToUpper.Equals(Key.ToUpper) Then Return True
        Next
        Return False
    End Function


    ''' <summary>
    ''' Returns a new collection holding only the user-defined members of the given dimension, in
    ''' list order. The members are the same instances, not clones, and Add's default check drops
    ''' repeated unique names.
    ''' </summary>
    Friend Function GetItemsByDimension(ByVal MyUniqueName As String) As CPFilterMembers
        GetItemsByDimension = New CPFilterMembers
        If Count <= 0 Then Return GetItemsByDimension
        Dim myItem As CPFilterMember
        Dim Key As Integer
        For Key = 0 To Count - 1
            myItem = Item(Key)
            If CType(myItem.Dimension, BaseObject).UniqueName.Equals(MyUniqueName) AndAlso myItem.IsUserDefined Then GetItemsByDimension.Add(myItem)
        Next
    End Function
    ''' <summary>
    ''' Works the same way, but matches on the unique name of the member's hierarchy.
    ''' </summary>
    Friend Function GetItemsByHeirarchy(ByVal MyUniqueName As String) As CPFilterMembers
        GetItemsByHeirarchy = New CPFilterMembers
        If Count <= 0 Then Return GetItemsByHeirarchy
        Dim myItem As CPFilterMember
        Dim Key As Integer
        For Key = 0 To Count - 1
            myItem = Item(Key)
            If CType(myItem.Heirarchy, BaseObject).UniqueName.Equals(MyUniqueName) AndAlso myItem.IsUserDefined Then GetItemsByHeirarchy.Add(myItem)
        Next
    End Function
End Class
End Namespace
