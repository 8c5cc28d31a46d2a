' Holds query filter members, each tied to an OLAP level, and a list type that collects them with
' duplicate checks and builds filtered subsets and caption strings. A QueryTableFilter is made
' from a unique name, a caption and a level; its hierarchy, dimension and tooltip are all read
' through that level, so a filter with no level fails on those members. QueryTableFilters appends
' through Insert at the end of the list and deduplicates either by unique name or by dimension
' plus member key. Its GetItems and caption methods keep only user-defined filters unless told
' otherwise, and the subsets they return hold the same filter objects, not copies.
Imports SP = GarroTix.Strings
Imports MSOnt = GarroTix.Connectors.MSOlap80.AdomdInterop
Imports AdomdServer = Microsoft.AnalysisServices.AdomdServer
Imports ClientOlap = Microsoft.AnalysisServices.AdomdClient

Public Class QueryTableFilter

#Region " Declarations "
    Private mvarUniqueName As String
    Private mvarCaption As String
    Private mvarShortToolTip As String
    ''' <summary>
    ''' Source of the Heirarchy, Dimension and tooltip details; those members dereference it without
    ''' a check.
    ''' </summary>
    Private mvarLevel As MSOnt.Server.Level
    ''' <summary>
    ''' Selects the filters kept by the GetItems methods and, by default, by the caption builders.
    ''' </summary>
    Private mvarIsUserDefined As Boolean
    ''' <summary>
    ''' Empty means not yet set; the MemberKey getter then fills it from the caption.
    ''' </summary>
    Private mvarMemberKey As String
    Private mvarIsRecognizedInMDX As Boolean
#End Region

#Region " Constructors "
    ''' <summary>
    ''' Only reachable through the public constructor and Clone, so every instance starts from these
    ''' empty defaults.
    ''' </summary>
    Private Sub New()
        MyBase.New()
        mvarIsRecognizedInMDX = False
        mvarUniqueName = ""
        mvarCaption = ""
        mvarShortToolTip = ""
        mvarMemberKey = ""
        mvarLevel = Nothing
        mvarIsUserDefined = False
    End Sub

    ''' <summary>
    ''' Copies every field, including the cached tooltip and member key, and assigns the same Level
    ''' rather than copying it.
    ''' </summary>
    Public Function Clone() As QueryTableFilter
        Dim MyReturn As New QueryTableFilter
        MyReturn.mvarUniqueName = mvarUniqueName
        MyReturn.mvarCaption = mvarCaption
        MyReturn.mvarShortToolTip = mvarShortToolTip
        MyReturn.mvarMemberKey = mvarMemberKey
        MyReturn.mvarLevel = mvarLevel
        MyReturn.mvarIsUserDefined = mvarIsUserDefined
        MyReturn.mvarIsRecognizedInMDX = mvarIsRecognizedInMDX
        Return MyReturn
    End Function


    Public Sub New(ByVal MyUniqueName As String, ByVal MyCaption As String, ByRef MyLevel As MSOnt.Server.Level)
        Me.New()
        mvarUniqueName = MyUniqueName
        mvarCaption = MyCaption
        mvarLevel = MyLevel
    End Sub

#End Region

#Region " Properties "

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

    Public Property IsNotRecognizedInMDX() As Boolean
        Get
            Return mvarIsRecognizedInMDX
        End Get
        Set(ByVal Value As Boolean)
            mvarIsRecognizedInMDX = Value
        End Set
    End Property

    Public Property MemberKey() As String
        Get
            ' Lazily stores the caption as the key, so once read the field stays empty only if the
            ' caption is empty; e.g. caption "Paris" with no key set returns and stores "Paris".
            If mvarMemberKey = "" Then mvarMemberKey = Caption
            Return mvarMemberKey
        End Get
        Set(ByVal Value As String)
            mvarMemberKey = Value
        End Set
    End Property

    Public ReadOnly Property ShortToolTip() As String
        Get
            ' Built on first read and cached, so later changes to the level do not show. Needs a
            ' level, since every line after the first two reads it.
            If mvarShortToolTip = String.Empty Then
                mvarShortToolTip &= "Caption : " & Caption & vbCrLf
                mvarShortToolTip &= "Unique Name : " & UniqueName & vbCrLf
                mvarShortToolTip &= "Level Name : " & Level.Name & vbCrLf
                mvarShortToolTip &= "Level Depth : " & Level.Depth.ToString & vbCrLf
                mvarShortToolTip &= "Level Caption : " & Level.Caption & vbCrLf
                mvarShortToolTip &= "Hierarchy : " & Level.Heirarchy.Name & vbCrLf
                mvarShortToolTip &= "Hierarchy Unique Name : " & Level.Heirarchy.UniqueName & vbCrLf
                mvarShortToolTip &= "Dimension : " & Level.Dimension.Name & vbCrLf
                mvarShortToolTip &= "Dimension Unique Name : " & Level.Dimension.UniqueName
            End If
            Return mvarShortToolTip
        End Get
    End Property

    Public ReadOnly Property Level() As MSOnt.Server.Level
        Get
            Return mvarLevel
        End Get
    End Property

    Public ReadOnly Property Heirarchy() As MSOnt.Server.Heirarchy
        Get
            ' Delegates to the level, so a filter built with no level throws here.
            Return mvarLevel.Heirarchy
        End Get
    End Property

    Public ReadOnly Property Dimension() As MSOnt.Server.Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property

#End Region

#Region " Methods "

#End Region

End Class

Public Class QueryTableFilters

    Inherits CollectionBase

#Region " Constructors "
    Public Sub New()
        MyBase.New()
    End Sub
#End Region

#Region " Methods (Add / Insert) "

    ''' <summary>
    ''' Returns the filter's index. With the check on, a unique name already present (exact,
    ''' case-sensitive match) leaves the list unchanged and returns the first holder's index; e.g.
    ''' adding a second "[Time].[2004]" filter to a list where one sits at index 3 returns 3.
    ''' </summary>
    Public Function Add(ByVal MyCategory As QueryTableFilter, Optional ByVal MyCheck As Boolean = True) As Integer
        If MyCheck Then
            If CheckingExistingItem(MyCategory.UniqueName) = False Then
                Me.Insert(List.Count, MyCategory)
                Return Me.List.Count - 1
            Else
                Return Me.IndexOf(Me.Item(MyCategory.UniqueName))
            End If
        Else
            Me.Insert(List.Count, MyCategory)
            Return Me.List.Count - 1
        End If
    End Function

    ''' <summary>
    ''' Deduplicates by dimension unique name (case-sensitive) plus member key compared after
    ''' ToUpper, so key "paris" matches an existing "PARIS" in the same dimension and that item's
    ''' index is returned. Reading MemberKey may store the caption as the key on both the new and
    ''' the existing filters.
    ''' </summary>
    Public Function AddbyMemberKey(ByVal MyCategory As QueryTableFilter) As Integer
        ' Empty only when both key and caption are empty; such filters are appended without a
        ' duplicate check.
        If MyCategory.MemberKey <> "" Then
            If CheckingMemberKey(MyCategory.Dimension.UniqueName, MyCategory.MemberKey) = False Then
                Me.Insert(List.Count, MyCategory)
                Return Me.List.Count - 1
            Else
                Dim index As Integer
                ' Repeats the CheckingMemberKey test to find the matching position; the first
                ' match wins.
                For index = 0 To Me.Count - 1
                    If Me.Item(index).Dimension.UniqueName.Equals(MyCategory.Dimension.UniqueName) AndAlso Me.Item(index).MemberKey.ToUpper.Equals(MyCategory.MemberKey.ToUpper) Then Return index
                Next
                Return Me.IndexOf(MyCategory)
            End If
        Else
            Me.Insert(List.Count, MyCategory)
            Return Me.List.Count - 1
        End If
    End Function

    ''' <summary>
    ''' Goes straight to the underlying IList, so the index must be between 0 and Count.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As QueryTableFilter)
        List.Insert(MyIndex, MyCategory)
    End Sub


#End Region

#Region " Properties "

    Default Public ReadOnly Property Item(ByVal Index As Integer) As QueryTableFilter
        Get
            Return CType(Me.List.Item(Index), QueryTableFilter)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan for the first filter whose unique name equals the key exactly; Nothing when none
    ''' matches or the list is empty.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal Mykey As String) As QueryTableFilter
        Get
            If Me.Count <= 0 Then Return Nothing
            Dim index As Integer
            Dim mQueryTableFilter As QueryTableFilter
            For index = 0 To Me.Count - 1
                mQueryTableFilter = Me.Item(index)
                If mQueryTableFilter.UniqueName.Equals(Mykey) Then
                    Return mQueryTableFilter
                End If
            Next
            Return Nothing
        End Get
    End Property
#End Region

#Region " Methods "

    ''' <summary>
    ''' QueryTableFilter does not override Equals, so Remove, Contains and IndexOf match by object
    ''' reference, not by unique name.
    ''' </summary>
    Public Sub Remove(ByVal Category As QueryTableFilter)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As QueryTableFilter) As Boolean
        Return List.Contains(Category)
    End Function

    Public Function IndexOf(ByVal Category As QueryTableFilter) As Integer
        Return List.IndexOf(Category)
    End Function

    ''' <summary>
    ''' Same exact, case-sensitive unique-name match as the string indexer; Add uses it to decide on
    ''' duplicates.
    ''' </summary>
    Public Function CheckingExistingItem(ByVal Key As String) As Boolean

        If Me.Count <= 0 Then Return False
        Dim index As Integer
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If mQueryTableFilter.UniqueName.Equals(Key) Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' Only the member key is compared case-insensitively; the dimension unique name must match
    ''' exactly.
    ''' </summary>
    Public Function CheckingMemberKey(ByVal MyUniqueName As String, ByVal Key As String) As Boolean

        If Me.Count <= 0 Then Return False
        Dim index As Integer
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If mQueryTableFilter.Dimension.UniqueName.Equals(MyUniqueName) AndAlso mQueryTableFilter.MemberKey.ToUpper.Equals(Key.ToUpper) Then Return True
        Next
        Return False

    End Function

    ''' <summary>
    ''' The result holds the same filter objects; going through Add with its default check drops
    ''' repeated unique names, so the subset can be shorter than the matches.
    ''' </summary>
    Public Function GetItemsByDimension(ByVal MyUniqueName As String) As QueryTableFilters
        Dim MyQueryTableFilters As New QueryTableFilters
        If Me.Count <= 0 Then Return MyQueryTableFilters
        Dim index As Integer
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If mQueryTableFilter.Dimension.UniqueName.Equals(MyUniqueName) AndAlso mQueryTableFilter.IsUserDefined Then MyQueryTableFilters.Add(mQueryTableFilter)
        Next
        Return MyQueryTableFilters
    End Function

    ''' <summary>
    ''' Unlike AddbyMemberKey, the member key here must match exactly, including case.
    ''' </summary>
    Public Function GetItemsByDimension(ByVal MyUniqueName As String, ByVal MyMemberKey As String) As QueryTableFilters
        Dim MyQueryTableFilters As New QueryTableFilters
        If Me.Count <= 0 Then Return MyQueryTableFilters
        Dim index As Integer
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If mQueryTableFilter.Dimension.UniqueName.Equals(MyUniqueName) AndAlso _
                mQueryTableFilter.IsUserDefined AndAlso _
                mQueryTableFilter.MemberKey.Equals(MyMemberKey) Then _
                MyQueryTableFilters.Add(mQueryTableFilter)
        Next
        Return MyQueryTableFilters
    End Function

    ''' <summary>
    ''' Matches on the level's hierarchy rather than its dimension, keeping only user-defined
    ''' filters.
    ''' </summary>
    Public Function GetItemsByHeirarchy(ByVal MyUniqueName As String) As QueryTableFilters
        Dim MyQueryTableFilters As New QueryTableFilters
        If Me.Count <= 0 Then Return MyQueryTableFilters
        Dim index As Integer
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If mQueryTableFilter.Heirarchy.UniqueName.Equals(MyUniqueName) AndAlso mQueryTableFilter.IsUserDefined Then MyQueryTableFilters.Add(mQueryTableFilter)
        Next
        Return MyQueryTableFilters
    End Function

    ''' <summary>
    ''' Joins non-empty captions with ", " in list order; e.g. user-defined captions "A", "" and "B"
    ''' give "A, B", and an empty list gives an empty string. With the flag off, filters that are
    ''' not user-defined are included too.
    ''' </summary>
    Public Function GetCaption(Optional ByVal MyCheckForUserdefined As Boolean = True) As String
        Dim index As Integer
        Dim Retstr As String = ""
        If Me.Count <= 0 Then Return Retstr
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If MyCheckForUserdefined Then
                If mQueryTableFilter.IsUserDefined AndAlso mQueryTableFilter.Caption <> "" Then
                    ' The separator goes before every caption except the first one appended.
                    If Retstr <> "" Then Retstr &= ", "
                    Retstr &= mQueryTableFilter.Caption
                End If
            Else
                If mQueryTableFilter.Caption <> "" Then
                    If Retstr <> "" Then Retstr &= ", "
                    Retstr &= mQueryTableFilter.Caption
                End If
            End If
        Next
        Return Retstr
    End Function

    ''' <summary>
    ''' Applies the same filter as GetCaption but returns the captions as separate entries instead
    ''' of one joined string.
    ''' </summary>
    Public Function GetCaptions(Optional ByVal MyCheckForUserdefined As Boolean = True) As SP.CPStrings
        Dim index As Integer
        Dim Retstr As New SP.CPStrings
        If Me.Count <= 0 Then Return Retstr
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If MyCheckForUserdefined Then
                If mQueryTableFilter.IsUserDefined AndAlso mQueryTableFilter.Caption <> "" Then Retstr.Add(mQueryTableFilter.Caption)
            Else
                If mQueryTableFilter.Caption <> "" Then Retstr.Add(mQueryTableFilter.Caption)
            End If
        Next
        Return Retstr
    End Function

    ''' <summary>
    ''' Prefixes each caption with its dimension name, adding the hierarchy name when the hierarchy
    ''' unique name differs from the dimension's; e.g. dimension "Time", hierarchy "Fiscal" and
    ''' caption "2004" give "Time.Fiscal - 2004", while a hierarchy sharing the dimension's unique
    ''' name gives "Time - 2004".
    ''' </summary>
    Public Function GetPrintCaption(Optional ByVal MyCheckForUserdefined As Boolean = True) As String
        Dim index As Integer
        Dim Retstr As String = ""
        If Me.Count <= 0 Then Return Retstr
        Dim mQueryTableFilter As QueryTableFilter
        For index = 0 To Me.Count - 1
            mQueryTableFilter = Me.Item(index)
            If MyCheckForUserdefined Then
                If mQueryTableFilter.IsUserDefined AndAlso mQueryTableFilter.Caption <> "" Then
                    If Retstr <> "" Then Retstr &= ", "
                    If mQueryTableFilter.Level.Heirarchy.UniqueName <> mQueryTableFilter.Level.Dimension.UniqueName Then
                        Retstr &= mQueryTableFilter.Level.Dimension.Name & "." & mQueryTableFilter.Level.Heirarchy.Name & " - " & mQueryTableFilter.Caption
                    Else
                        Retstr &= mQueryTableFilter.Level.Dimension.Name & " - " & mQueryTableFilter.Caption
                    End If

                End If
            Else
                If mQueryTableFilter.Caption <> "" Then
                    If Retstr <> "" Then Retstr &= ", "
                    If mQueryTableFilter.Level.Heirarchy.UniqueName <> mQueryTableFilter.Level.Dimension.UniqueName Then
                        Retstr &= mQueryTableFilter.Level.Dimension.Name & "." & mQueryTableFilter.Level.Heirarchy.Name & " - " & mQueryTableFilter.Caption
                    Else
                        Retstr &= mQueryTableFilter.Level.Dimension.Name & " - " & mQueryTableFilter.Caption
                    End If
                End If
            End If
        Next
        Return Retstr
    End Function
#End Region

End Class
