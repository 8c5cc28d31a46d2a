' Wraps one Analysis Services member, reached through ADOMD.NET, with a selection option (self,
' children, descendants, siblings, last or next periods) and holds the tuple, caption and
' expression settings tied to that selection. The constructors seed defaults: a new object id, a
' lag of 2 and five empty CPStrings collections. The second constructor also links the item to the
' CPMember it is nested under. ParentCPMemberLevel combines the options along the chain returned
' by GetParentMembers to work out which level the selection lands on. Most other members are plain
' accessors over private fields.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Strings
Imports GarroTix.Strings.StringDelimiter
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Utility.SpCommonLib

Partial Public Class CPMember
    Inherits CPFunctionMember
    Implements ILocalization

    ''' <summary>
    ''' The ADOMD member the selection starts from; its Level seeds mvarDescendantLevel and anchors
    ''' every branch of ParentCPMemberLevel.
    ''' </summary>
    Private mvarParent As Member
    Private mvarCPOption As CPOption
    ''' <summary>
    ''' Used only when the option is Descendants; the constructor starts it at the parent member's
    ''' own level.
    ''' </summary>
    Private mvarDescendantLevel As Level
    Private mvarSearchConditions As MemberSearchConditions
    Private mvarLag As Integer
    ''' <summary>
    ''' The CPMember this one is nested under, or Nothing for a top-level item; ParentCPMemberLevel
    ''' reads it when the parent chain holds exactly one entry.
    ''' </summary>
    Private mvarParentCPMember As CPMember
    Private mvarTimeMember As TimeMember
    Private mvarCPInnerFunction As CPInnerFunction
    Private MojF As String 'pamti Format koji je postavio korisnik, inace vrednost je ""
    Private Pomak As String 'atribut od CPInnerFunction-a kada je Operator="T-"
    Private CPMemberCaption As String
    'referenca ka Element-u-roditelju ovog Element-a CPMember ( moze biti roditelj i iz druge hijeararhije )
    Private MCPBase As CPMember

    ''' <summary>
    ''' Both flags are overwritten by the constructor's optional arguments, which also default to
    ''' True.
    ''' </summary>
    Public IsAllMember As Boolean = True
    Public IsShortName As Boolean = True

    Private mvarCPmemberUniqueName As String = ""
    Private mvarCPmemberCaption As String = ""
    Private mvarSelectedLanguage As Constants.LanguageEnum
    Private mvarCulture As Globalization.CultureInfo

    Private TupleCounter As Integer = 1000000
    Private SetCounter As Integer = 1000000
    Private mvarYMDuniqueName As String = ""
    Private mvarYMDcaption As String = ""
    Private mvarCaptionByUser As String = ""
    Private mvarFormatStringByUser As String = ""
    Private mvarAddedMemberUniqueName As String = ""
    Private mvarAddedMemberCaption As String = ""
    Private mvarMathAddedMemberWithExpression As String = ""
    Private mvarBaseMemberUniqueName As String = ""
    Private mvarBaseMemberCaption As String = ""
    Private mvarMathBaseMemberWithExpression As String = ""
    Private mvarMathOperationType As String = ""
    Private mvarMathSolveOrder As String = ""    '1 For ADD

    ''' <summary>
    ''' MyParent must not be Nothing, because its Level is read at once. The option starts as None,
    ''' so ParentCPMemberLevel returns Nothing until another option is set. The five CPStrings are
    ''' created here so the Tuple collection properties are usable straight after construction.
    ''' </summary>
    Public Sub New(ByRef MyParent As Member, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        mvarParent = MyParent
        mvarCPOption = CPOption.CPOption_None
        mvarDescendantLevel = MyParent.Level
        mvarSearchConditions = Nothing
        mvarObjectID = GarroTix.Strings.GuidHelper.GetGUID(False, True)
        mvarLag = 2
        mvarShortTooltip = ""
        mvarParentCPMember = Nothing
        mvarTimeMember = Nothing
        mvarCPInnerFunction = Nothing
        IsShortName = useShortName
        IsAllMember = useAllMembers
        mvarTupleHierarchiesStrings = New CPStrings()
        mvarTupleMembersStrings = New CPStrings()
        mvarTupleCaptionStrings = New CPStrings()
        mvarTupleDimensionsStrings = New CPStrings()
        mvarTupleWithMemberExpressionStrings = New CPStrings()
    End Sub

    ''' <summary>
    ''' Chains to the first constructor for all defaults and then stores the enclosing CPMember. The
    ''' tuple collections are then built again, so each one is still empty and new on return.
    ''' </summary>
    Public Sub New(ByRef MyParent As Member, ByRef MyParentCPMember As CPMember, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        Call Me.New(MyParent, useAllMembers, useShortName)
        mvarParentCPMember = MyParentCPMember
        mvarTupleHierarchiesStrings = New CPStrings()
        mvarTupleMembersStrings = New CPStrings()
        mvarTupleCaptionStrings = New CPStrings()
        mvarTupleDimensionsStrings = New CPStrings()
        mvarTupleWithMemberExpressionStrings = New CPStrings()
    End Sub

#Region "Expression properties"
    Private mvarOldDefinition As Boolean = True
    ''' <summary>
    ''' Derived only from DefinitionString: True while it is Nothing or "", False once any text is
    ''' stored.
    ''' </summary>
    Public ReadOnly Property OldDefinition() As Boolean
        Get
            If String.IsNullOrEmpty(DefinitionString) Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property

    Private mvarDefinitionString As String = ""
    Public Property DefinitionString() As String
        Get
            Return mvarDefinitionString
        End Get
        Set(ByVal value As String)
            mvarDefinitionString = value
        End Set
    End Property

    Private mvarIncluded As Boolean = True
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(value As Boolean)
            mvarIncluded = value
        End Set
    End Property

    Private mvarVisible As Boolean = True
    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(value As Boolean)
            mvarVisible = value
        End Set
    End Property

    ''' <summary>
    ''' Five parallel string collections describing the tuple (captions, member unique names,
    ''' hierarchies, dimensions and member expressions); each starts empty in the constructor.
    ''' </summary>
    Private mvarTupleCaptionStrings As CPStrings
    Private mvarTupleMembersStrings As CPStrings
    Private mvarTupleHierarchiesStrings As CPStrings
    Private mvarTupleDimensionsStrings As CPStrings
    Private mvarTupleWithMemberExpressionStrings As CPStrings

    Public Property TupleWithMemberExpressionStrings As CPStrings
        Get
            Return mvarTupleWithMemberExpressionStrings
        End Get
        Set(value As CPStrings)
            mvarTupleWithMemberExpressionStrings = value
        End Set
    End Property

    Public Property TupleMembersStrings As CPStrings
        Get
            Return mvarTupleMembersStrings
        End Get
        Set(value As CPStrings)
            mvarTupleMembersStrings = value
        End Set
    End Property

    Public Property TupleCaptionStrings As CPStrings
        Get
            Return mvarTupleCaptionStrings
        End Get
        Set(value As CPStrings)
            mvarTupleCaptionStrings = value
        End Set
    End Property

    Public Property TupleHierarchiesStrings As CPStrings
        Get
            Return mvarTupleHierarchiesStrings
        End Get
        Set(value As CPStrings)
            mvarTupleHierarchiesStrings = value
        End Set
    End Property

    Public Property TupleDimensionsStrings As CPStrings
        Get
            Return mvarTupleDimensionsStrings
        End Get
        Set(value As CPStrings)
            mvarTupleDimensionsStrings = value
        End Set
    End Property

    ''' <summary>
    ''' A stored count that the setter does not check against the collections; callers keep it in
    ''' step themselves.
    ''' </summary>
    Private mvarTupleHierarchiesCount As Integer = 0
    Public Property TupleHierarchiesCount As Integer
        Get
            Return mvarTupleHierarchiesCount
        End Get
        Set(value As Integer)
            mvarTupleHierarchiesCount = value
        End Set
    End Property

    Private mvarTupleMembersUN As String = ""
    Public Property TupleMembersUN As String
        Get
            Return mvarTupleMembersUN
        End Get
        Set(value As String)
            mvarTupleMembersUN = value
        End Set
    End Property

    Private mvarTupleCaption As String = ""
    Public Property TupleCaption As String
        Get
            Return mvarTupleCaption
        End Get
        Set(value As String)
            mvarTupleCaption = value
        End Set
    End Property

    Private mvarTupleHierarchiesUN As String = ""
    Public Property TupleHierarchiesUN As String
        Get
            Return mvarTupleHierarchiesUN
        End Get
        Set(value As String)
            mvarTupleHierarchiesUN = value
        End Set
    End Property

    Private mvarTupleDimensionsUN As String = ""
    Public Property TupleDimensionsUN As String
        Get
            Return mvarTupleDimensionsUN
        End Get
        Set(value As String)
            mvarTupleDimensionsUN = value
        End Set
    End Property

    Private mvarTupleWithMemberExpression As String = ""

#End Region

    Public Property MCPBaseElement() As CPMember
        Get
            Return MCPBase
        End Get
        Set(value As CPMember)
            MCPBase = value
        End Set
    End Property

    Public ReadOnly Property Parent() As Member
        Get
            Return mvarParent
        End Get
    End Property

    Public ReadOnly Property ParentCPMember() As CPMember
        Get
            Return mvarParentCPMember
        End Get
    End Property

    ''' <summary>
    ''' The count of GetParentMembers picks one of three ways to find the level. With no parents,
    ''' the own option is applied to Parent.Level. With one parent, the parent's option is applied
    ''' to its member's level and then the own option is applied. With more parents, the options
    ''' along the chain are folded from the last entry back to the first, starting from this item's
    ''' Parent.Level, and then the own option is applied. Whenever no level can be found, the result
    ''' is Nothing.
    ''' </summary>
    Public ReadOnly Property ParentCPMemberLevel() As Level
        Get
            Dim c As CPMembers
            Dim e As CPMember
            Dim h As Level
            Dim i As Integer
            Dim j As CPMember
            Dim k As Level
            Dim l As Integer

            If Parent Is Nothing Then
                Return Nothing
            Else
                If Parent.Level Is Nothing Then
                    Return Nothing
                Else
                    c = GetParentMembers()
                    l = c.Count
                    ' No parents: Self, Siblings, SelfAndSiblings and the period options stay on
                    ' Parent.Level; Children, SelfAndChildren and ChildrenAndSelf move one level
                    ' down. Descendants with no DescendantLevel, and the None option, match no
                    ' case or return nothing, so they fall through to the final Return Nothing.
                    If l = 0 Then
                        Select Case CPMemberOption
                            Case CPOption.CPOption_Self
                                Return Parent.Level
                            Case CPOption.CPOption_Children
                                Return Parent.Level.NextLevel
                            Case CPOption.CPOption_Descendants
                                If Not mvarDescendantLevel Is Nothing Then Return mvarDescendantLevel
                            Case CPOption.CPOption_SelfAndChildren, CPOption.CPOption_ChildrenAndSelf
                                Return Parent.Level.NextLevel
                            Case CPOption.CPOption_Siblings, CPOption.CPOption_SelfAndSiblings
                                Return Parent.Level
                            Case CPOption.CPOption_LastPeriods, CPOption.CPOption_NextPeriods
                                Return Parent.Level
                        End Select
                    ElseIf l = 1 Then
                        ' One parent: the parent's option is applied first. A parent using Self or
                        ' None leaves h as Nothing, so the result is Nothing. Example: the parent
                        ' is on a Year member with Children, giving Quarter; this item also uses
                        ' Children, giving Month.
                        h = Nothing
                        If ParentCPMember Is Nothing Then Return Nothing
                        e = ParentCPMember
                        If e.Parent Is Nothing Then Return Nothing
                        If e.Parent.Level Is Nothing Then Return Nothing
                        Select Case e.CPMemberOption
                            Case CPOption.CPOption_Children
                                h = e.Parent.Level.NextLevel
                            Case CPOption.CPOption_Descendants
                                If Not e.DescendantLevel Is Nothing Then h = e.DescendantLevel
                            Case CPOption.CPOption_SelfAndChildren, CPOption.CPOption_ChildrenAndSelf
                                h = e.Parent.Level.NextLevel
                            Case CPOption.CPOption_Siblings, CPOption.CPOption_SelfAndSiblings
                                h = e.Parent.Level
                            Case CPOption.CPOption_LastPeriods, CPOption.CPOption_NextPeriods
                                h = e.Parent.Level
                        End Select
                        If h Is Nothing Then Return Nothing
                        ' Only options that move down change h here. Siblings and period options
                        ' keep the level the parent produced, and Descendants without a
                        ' DescendantLevel also keeps it.
                        Select Case CPMemberOption
                            Case CPOption.CPOption_Children
                                h = h.NextLevel
                            Case CPOption.CPOption_Descendants
                                If Not DescendantLevel Is Nothing Then h = DescendantLevel
                            Case CPOption.CPOption_SelfAndChildren, CPOption.CPOption_ChildrenAndSelf
                                h = h.NextLevel
                        End Select
                        If h Is Nothing Then Return Nothing
                        Return h
                    ElseIf l > 1 Then
                        ' ParentCPMember is only checked for Nothing; the walk itself uses the
                        ' collection c. Example: two chain entries with Children and an own option
                        ' of Children starting at level L give L+1, L+2 and then L+3.
                        k = Nothing
                        If ParentCPMember Is Nothing Then Return Nothing
                        If Parent Is Nothing Then Return Nothing
                        If Parent.Level Is Nothing Then Return Nothing
                        k = Parent.Level
                        ' The walk runs backwards from c.Count - 1 to 0, so the entry at the end
                        ' of the collection is applied first. Options other than Children,
                        ' Descendants and the SelfAndChildren pair leave k unchanged.
                        For i = c.Count - 1 To 0 Step -1
                            j = c(i)
                            Select Case j.CPMemberOption
                                Case CPOption.CPOption_Children
                                    k = k.NextLevel
                                Case CPOption.CPOption_Descendants
                                    If Not j.DescendantLevel Is Nothing Then k = j.DescendantLevel
                                Case CPOption.CPOption_SelfAndChildren, CPOption.CPOption_ChildrenAndSelf
                                    k = k.NextLevel
                            End Select
                        Next
                        If k Is Nothing Then Return Nothing
                        Select Case CPMemberOption
                            Case CPOption.CPOption_Children
                                k = k.NextLevel
                            Case CPOption.CPOption_Descendants
                                If Not DescendantLevel Is Nothing Then k = DescendantLevel
                            Case CPOption.CPOption_SelfAndChildren, CPOption.CPOption_ChildrenAndSelf
                                k = k.NextLevel
                        End Select
                        If k Is Nothing Then Return Nothing
                        Return k
                    End If
                    Return Nothing
                End If
            End If
        End Get
    End Property

    ''' <summary>
    ''' Read for the Descendants option both here and for parents in the chain; leaving it as
    ''' Nothing makes Descendants keep the level reached so far, or return Nothing when there are no
    ''' parents.
    ''' </summary>
    Public Property DescendantLevel() As Level
        Get
            Return mvarDescendantLevel
        End Get
        Set(value As Level)
            mvarDescendantLevel = value
        End Set
    End Property

    ''' <summary>
    ''' Setting this changes what ParentCPMemberLevel returns at once, because that level is
    ''' recomputed on each read and never cached.
    ''' </summary>
    Public Property CPMemberOption() As CPOption
        Get
            Return mvarCPOption
        End Get
        Set(value As CPOption)
            mvarCPOption = value
        End Set
    End Property

    Public Property SearchConditions() As MemberSearchConditions
        Get
            Return mvarSearchConditions
        End Get
        Set(value As MemberSearchConditions)
            mvarSearchConditions = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 2 from the constructor; the setter stores any integer, including zero or negative
    ''' values, without checks.
    ''' </summary>
    Public Property Lag() As Integer
        Get
            Return mvarLag
        End Get
        Set(value As Integer)
            mvarLag = value
        End Set
    End Property

    Public Property MojFormat() As String
        Get
            Return MojF
        End Get
        Set(value As String)
            MojF = value
        End Set
    End Property

    Public Property MojPomak() As String
        Get
            Return Pomak
        End Get
        Set(value As String)
            Pomak = value
        End Set
    End Property

    ''' <summary>
    ''' Returns Nothing until it is set, because CPMemberCaption has no initializer, unlike
    ''' mvarCPmemberCaption, which starts as "".
    ''' </summary>
    Public Property CPMCaption() As String
        Get
            Return CPMemberCaption
        End Get
        Set(value As String)
            CPMemberCaption = value
        End Set
    End Property

End Class
