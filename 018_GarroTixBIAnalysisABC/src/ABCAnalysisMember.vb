' Models hierarchy members chosen for an ABC analysis parameter, plus a collection of them. Each
' member keeps a back reference to its owning parameter, and reaches the client and group through
' it. Its server Level ties it to an OLAP hierarchy, from which hierarchy names and descendant
' levels are read. The collection skips members whose UniqueName is already present, and looks
' members up by Name ignoring case.
Imports GarroTix.Common.Definitions.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

#Region "Member"

Public Class ABCAnalysisMember
    Inherits ABCAnalysisBaseObject
    ''' <summary>
    ''' Owning parameter, shared by reference with every copy. ABCAnalysisClient and
    ''' ABCAnalysisGroup read through it without a check, so it must be set.
    ''' </summary>
    Private mvarABCAnalysisParameter As ABCAnalysisParameter
    Private mvarLevel As Server.Level


#Region "Custom"

    Private mvarCaption As String

    ''' <summary>
    ''' Shallow copy: the clone shares this member's parameter and Level object, and copies the
    ''' caption, name and unique name strings.
    ''' </summary>
    Public Function Clone() As ABCAnalysisMember
        Dim MyClone As New ABCAnalysisMember(mvarABCAnalysisParameter)
        MyClone.Level = mvarLevel
        MyClone.Caption = mvarCaption
        MyClone.Name = mvarName
        MyClone.UniqueName = mvarUniqueName
        Return MyClone
    End Function

    ''' <summary>
    ''' Copies the same fields as Clone, but into a filter-member object tied to the same parameter.
    ''' </summary>
    Public Function GetABCAnalysisFilterMember() As ABCAnalysisFilterMember
        Dim MyFilterMember As New ABCAnalysisFilterMember(mvarABCAnalysisParameter)
        MyFilterMember.Level = mvarLevel
        MyFilterMember.Caption = mvarCaption
        MyFilterMember.Name = mvarName
        MyFilterMember.UniqueName = mvarUniqueName
        Return MyFilterMember
    End Function

    ''' <summary>
    ''' Caption starts as an empty string rather than Nothing, so callers can use string methods on
    ''' it straight away.
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.mvarObjectType = ObjectTypeEnum.ABCAnalysis_Member
        mvarABCAnalysisParameter = MyABCAnalysisParameter
        mvarCaption = String.Empty
    End Sub

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            Return mvarABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            Return mvarABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property

    Public Property Level() As Server.Level
        Get
            Return mvarLevel
        End Get
        Set(ByVal Value As Server.Level)
            mvarLevel = Value
        End Set
    End Property


    ''' <summary>
    ''' Gives an empty string when the level or its hierarchy is missing, so CheckHierarchyExists
    ''' can call ToUpper on the result without a null check.
    ''' </summary>
    Public ReadOnly Property HeirarchyUniqueName() As String
        Get
            If mvarLevel Is Nothing Then
                Return String.Empty
            Else
                If mvarLevel.Heirarchy Is Nothing Then
                    Return String.Empty
                Else
                    Return mvarLevel.Heirarchy.UniqueName
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Display name of the hierarchy. When Name equals UniqueName, the Caption is used if it is
    ''' non-empty; otherwise the brackets are stripped from Name. When they differ, the brackets are
    ''' stripped from UniqueName. For example, Name "[Product]" with an empty caption gives
    ''' "Product", and UniqueName "[Time].[Fiscal]" gives "Time.Fiscal".
    ''' </summary>
    Public ReadOnly Property HeirarchyName() As String
        Get
            Dim MyValue As String = String.Empty
            If mvarLevel Is Nothing Then
                Return MyValue
            End If
            If mvarLevel.Heirarchy.Name.Equals(mvarLevel.Heirarchy.UniqueName) Then
                If Not mvarLevel.Heirarchy.Caption.Equals(String.Empty) Then
                    MyValue = mvarLevel.Heirarchy.Caption
                Else
                    MyValue = Replace(mvarLevel.Heirarchy.Name, "[", "")
                    MyValue = Replace(MyValue, "]", "")
                End If
            Else
                MyValue = Replace(mvarLevel.Heirarchy.UniqueName, "[", "")
                MyValue = Replace(MyValue, "]", "")
            End If
            Return MyValue
        End Get
    End Property

    ''' <summary>
    ''' Appends one descendant entry to the given analysis level for each level below this member's
    ''' level, in hierarchy order. For example, with levels All, Year, Quarter, Month and a member
    ''' at Year, it adds Quarter then Month. Entries already in the list are not checked for
    ''' duplicates. It does nothing for a measure level, a member with no level, or a target with no
    ''' descendant list.
    ''' </summary>
    Public Sub AddDescendantLevels(ByRef MyABCAnalysisLevel As ABCAnalysisLevel)
        Dim MyDestinationABCAnalysisLevel As ABCAnalysisDescendantLevel
        Dim MyMemberLevel As Integer
        Dim i As Integer
        If MyABCAnalysisLevel.ABCAnalysisDescendantLevels Is Nothing Then Exit Sub
        If mvarLevel Is Nothing Then Exit Sub
        If mvarLevel.IsMeasureLevel = True Then Exit Sub
        Dim MyHit As Boolean = False
        For MyMemberLevel = 0 To mvarLevel.Heirarchy.Levels.Count - 1
            If mvarLevel.Heirarchy.Levels(MyMemberLevel).UniqueName.Equals(mvarLevel.UniqueName) Then
                MyHit = True
                Exit For
            End If
        Next
        ' The flag is needed because a search with no match leaves MyMemberLevel equal to Count,
        ' which is not a valid position.
        If MyHit = False Then Exit Sub
        ' A member at the last level has no descendants, so nothing is added.
        If MyMemberLevel + 1 <= mvarLevel.Heirarchy.Levels.Count - 1 Then
            For i = MyMemberLevel + 1 To mvarLevel.Heirarchy.Levels.Count - 1
                MyDestinationABCAnalysisLevel = New ABCAnalysisDescendantLevel(MyABCAnalysisLevel)
                MyDestinationABCAnalysisLevel.Level = mvarLevel.Heirarchy.Levels(i)
                MyABCAnalysisLevel.ABCAnalysisDescendantLevels.Add(MyDestinationABCAnalysisLevel)
            Next
        End If
    End Sub

#End Region

End Class

#End Region

#Region "Members"

''' <summary>
''' Ordered list of ABCAnalysisMember objects that all belong to one parameter.
''' </summary>
Public Class ABCAnalysisMembers

    Inherits ABCAnalysisBaseCollectionObject

    Private mvarABCAnalysisParameter As ABCAnalysisParameter

#Region "Collection"

    ''' <summary>
    ''' Skips members whose UniqueName matches an existing one (case-sensitive). It returns the new
    ''' index, or else IndexOf of the object passed in.
    ''' </summary>
    Public Function Add(ByVal MyCategory As ABCAnalysisMember) As Integer
        If CheckingExistingItem(MyCategory) = False Then
            Insert(List.Count, MyCategory)
            Add = List.Count - 1
        Else
            Add = IndexOf(MyCategory)
        End If
    End Function

    ''' <summary>
    ''' Inserts directly, with no duplicate check.
    ''' </summary>
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As ABCAnalysisMember)
        List.Insert(MyIndex, MyCategory)
    End Sub

    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As ABCAnalysisMember
        Get
            Item = CType(List.Item(Index), ABCAnalysisMember)
        End Get
    End Property

    ''' <summary>
    ''' Linear scan that returns the first member whose Name matches ignoring case, or Nothing. Item
    ''' doubles as the loop variable, so Exit Property returns the current match.
    ''' </summary>
    Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As ABCAnalysisMember
        Get
            Dim MyCollection As IEnumerator
            MyCollection = List.GetEnumerator()
            While MyCollection.MoveNext() = True
                Item = CType(MyCollection.Current, ABCAnalysisMember)
                If Item.Name.ToUpper.Equals(MyNetworkName.ToUpper) Then
                    Exit Property
                End If
            End While
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As ABCAnalysisMember)
        List.Remove(Category)
    End Sub

    Public Function Contains(ByVal Category As ABCAnalysisMember) As Boolean
        Contains = List.Contains(Category)
    End Function

    ''' <summary>
    ''' Compares by UniqueName exactly. This differs from the string overload below, which compares
    ''' Name ignoring case.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal MyCategory As ABCAnalysisMember) As Boolean
        Dim Index As Integer
        Dim MyItem As ABCAnalysisMember
        If Count <= 0 Then Return False
        For Index = 0 To Count - 1
            MyItem = Item(Index)
            If MyItem.UniqueName.Equals(MyCategory.UniqueName) = True Then Return True
        Next Index
        Return False
    End Function

    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim Index As Integer
        Dim MyItem As ABCAnalysisMember
        If Count <= 0 Then Return False
        For Index = 0 To Count - 1
            MyItem = Item(Index)
            If MyItem.Name.ToUpper.Equals(Key.ToUpper) Then Return True
        Next Index
        Return False
    End Function

    ''' <summary>
    ''' Matches HeirarchyUniqueName ignoring case. Members without a level or hierarchy report an
    ''' empty string, so they match only an empty key.
    ''' </summary>
    Public Function CheckHierarchyExists(ByVal Key As String) As Boolean
        Dim Index As Integer
        Dim MyItem As ABCAnalysisMember
        If Count <= 0 Then Return False
        For Index = 0 To Count - 1
            MyItem = Item(Index)
            If MyItem.HeirarchyUniqueName.ToUpper.Equals(Key.ToUpper) Then
                Return True
            End If
        Next Index
        Return False
    End Function

    ''' <summary>
    ''' Unlike a member, the collection sets no initial state beyond its type tag and parent
    ''' parameter.
    ''' </summary>
    Sub New(ByRef MyABCAnalysisParameter As ABCAnalysisParameter)
        MyBase.mvarObjectType = ObjectTypeEnum.ABCAnalysis_Members
        mvarABCAnalysisParameter = MyABCAnalysisParameter
    End Sub

#End Region

#Region "Custom"

    Public ReadOnly Property ABCAnalysisParameter() As ABCAnalysisParameter
        Get
            Return mvarABCAnalysisParameter
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisClient() As ABCAnalysisClient
        Get
            Return mvarABCAnalysisParameter.ABCAnalysisClient
        End Get
    End Property

    Public ReadOnly Property ABCAnalysisGroup() As ABCAnalysisGroup
        Get
            Return mvarABCAnalysisParameter.ABCAnalysisGroup
        End Get
    End Property

    ''' <summary>
    ''' Reports the runtime type's full name, as ABCAnalysisMember does.
    ''' </summary>
    Public Overrides ReadOnly Property ModuleName() As String
        Get
            Return Me.GetType.FullName
        End Get
    End Property

#End Region

End Class

#End Region
