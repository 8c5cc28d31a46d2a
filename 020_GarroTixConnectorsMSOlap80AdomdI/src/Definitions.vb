' Defines the numeric codes for OLAP actions, processing, execution place and secured cells, plus
' a member search condition and a typed collection of those conditions. A MemberSearchCondition
' holds a start member, the property to compare ("Name" unless the constructor is given another),
' an operator that joins it to its neighbours, a comparison kind, a search value, a result cap and
' optional member property conditions. IsValid on a condition checks its property conditions
' against the level just below the start member. IsValid on the collection requires every
' condition to pass that check and all start members to sit at one level depth. The collection
' accepts only objects whose type is named MemberSearchCondition, and it raises events after adds,
' removes and clears.
Imports System.ComponentModel

''' <summary>
''' Bit values 1, 2 and 4 can be combined with Or. All is 0 and so carries no bits, which makes a
''' test such as (x And Batch) &lt;&gt; 0 False for it.
''' </summary>
Public Enum ActionInvocationType2000Enum
    All = 0
    Interactive = 1
    CubeOpen = 2
    Batch = 4
End Enum

''' <summary>
''' The first nine values are distinct powers of two, from 1 to 256. The values from 4096 up are
''' not: Standard 4097 is 4096 + 1 and so contains the URL bit. Compare whole values rather than
''' masking.
''' </summary>
Public Enum ActionTypeEnum
    CommandLine = 32
    Dataset = 8
    DrillThrough = 256
    HTML = 2
    Proprietary = 64
    Report = 128
    Rowset = 16
    Statement = 4
    URL = 1
    DrillThroughDefault = 4096
    ' Kinds the upper parts name that had no value here; each gets its own.
    Standard = 4097
    Menu = 4098
    ' The results window's action menu tells a drill apart from a drill-through.
    Drill = 4099
    ' Names the upper parts use for the same values.
    adActionTypeHtml = HTML
    UrlContent = URL
    Navigate = URL
    Reporting = Report
    Program = CommandLine
    Command = CommandLine
    adActionTypeDrillthrough = DrillThrough
End Enum

''' <summary>
''' These are numbered 0 to 8 in declared order, so [Set] is 2. It is bracketed because Set is a
''' Visual Basic keyword.
''' </summary>
Public Enum ActionTargetTypeEnum
    Cube
    Cells
    [Set]
    Hierarchy
    Level
    DimensionMembers
    HierarchyMembers
    LevelMembers
    AttributeMembers
End Enum

''' <summary>
''' The numbers differ from ActionInvocationType2000Enum: here Batch is 2, there it is 4. Convert
''' between the two by name or by an explicit mapping, not by CType.
''' </summary>
Public Enum ActionInvocationTypeEnum
    Interactive
    CubeOpen
    Batch
End Enum

''' <summary>
''' Numbering starts at 1, so 0 has no name, yet a field of this type that was never assigned holds
''' 0.
''' </summary>
Public Enum ActionCoordinateTypeEnum
    Cube = 1
    Dimension = 2
    Level = 3
    Member = 4
    [Set] = 5
    Cell = 6
End Enum

Public Enum CubeProcessOptimization
    RegularOptimizations = 0
    LazyOptimizations = 1
End Enum

Public Enum ExecutionLocation
    ExecuteUndefined = 0
    ExecuteAutoSelect = 1
    ExecuteOnClient = 2
    ExecuteOnServer = 3
End Enum

''' <summary>
''' These are numbered 0 to 5. The brackets let keywords such as Default and Error serve as names.
''' </summary>
Public Enum SecuredCellBehaviour
    [Default]
    NotAvailable
    [Error]
    [Null]
    Zero
    Secure
End Enum

''' <summary>
''' StartMember and OperatorType have no setters, so they are fixed by the constructor; the other
''' fields can be changed afterwards.
''' </summary>
Public Class MemberSearchCondition
    Private mvarStartMember As Member
    Private mvarPropertyName As String
    Private mvarOperatorType As SearchOperatorTypeEnum
    Public ReadOnly Property OperatorType() As SearchOperatorTypeEnum
        Get
            OperatorType = mvarOperatorType
        End Get
    End Property

    Private mvarConditionType As SearchConditionTypeEnum
    Private mvarSearchValue As String
    Private mvarMaxCount As Integer
    Private mvarMemberPropertyConditions As MemberPropertySearchConditions
    ''' <summary>
    ''' The four constructors without a PropertyName argument compare against "Name". Those without
    ''' MaxCount store 0. Those without MemberPropertyConditions start an empty collection, so
    ''' IncludesMemberProperties reads False.
    ''' </summary>
    Public Sub New(ByRef StartMember As Member, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String)
        mvarStartMember = StartMember
        mvarPropertyName = "Name"
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = 0
        mvarMemberPropertyConditions = New MemberPropertySearchConditions
    End Sub

    ''' <summary>
    ''' MaxCount is stored exactly as passed here; only the MaxCount setter turns negative numbers
    ''' into 0.
    ''' </summary>
    Public Sub New(ByRef StartMember As Member, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer)
        mvarStartMember = StartMember
        mvarPropertyName = "Name"
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = New MemberPropertySearchConditions
    End Sub

    Public Sub New(ByRef StartMember As Member, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartMember = StartMember
        mvarPropertyName = "Name"
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = 0
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    Public Sub New(ByRef StartMember As Member, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartMember = StartMember
        mvarPropertyName = "Name"
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    Public Sub New(ByRef StartMember As Member, ByVal PropertyName As String, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartMember = StartMember
        mvarPropertyName = PropertyName
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    Public ReadOnly Property StartMember() As Member
        Get
            StartMember = mvarStartMember
        End Get
    End Property

    ''' <summary>
    ''' This reads Count on the stored collection, so the MemberPropertyConditions setter must not
    ''' be given Nothing before this property or IsValid is read.
    ''' </summary>
    Public ReadOnly Property IncludesMemberProperties() As Boolean
        Get
            IncludesMemberProperties = (mvarMemberPropertyConditions.Count > 0)
        End Get
    End Property

    Public Property PropertyName() As String
        Get
            PropertyName = mvarPropertyName
        End Get
        Set(ByVal Value As String)
            mvarPropertyName = Value
        End Set
    End Property

    Public Property ConditionType() As SearchConditionTypeEnum
        Get
            ConditionType = mvarConditionType
        End Get
        Set(ByVal Value As SearchConditionTypeEnum)
            mvarConditionType = Value
        End Set
    End Property

    Public Property SearchValue() As String
        Get
            SearchValue = mvarSearchValue
        End Get
        Set(ByVal Value As String)
            mvarSearchValue = Value
        End Set
    End Property

    Public Property MaxCount() As Integer
        Get
            MaxCount = mvarMaxCount
        End Get
        Set(ByVal Value As Integer)
            ' Negative values are clamped, so setting MaxCount = -5 stores 0.
            If Value >= 0 Then mvarMaxCount = Value Else mvarMaxCount = 0
        End Set
    End Property

    Public Property MemberPropertyConditions() As MemberPropertySearchConditions
        Get
            MemberPropertyConditions = mvarMemberPropertyConditions
        End Get
        Set(ByVal Value As MemberPropertySearchConditions)
            mvarMemberPropertyConditions = Value
        End Set
    End Property

    ''' <summary>
    ''' Property conditions are checked against the level one below the start member. The four
    ''' built-in member names are accepted outright; any other name must equal the Caption of one of
    ''' that level's properties.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim PropIndex As Integer
            Dim PropertyFound As Boolean
            Dim NextLevel As Level
            Dim MemberPropertyCounter As Integer

            ' No member properties, we check if everything works (because we do no have to check)
            If IncludesMemberProperties = False Then
                Return True
            End If

            ' Check if there is a next level at all
            If (StartMember.LevelDepth + 1) < StartMember.Heirarchy.Levels.Count Then
                NextLevel = StartMember.Heirarchy.Levels(StartMember.LevelDepth + 1)
                If NextLevel Is Nothing = False Then
                    ' When the next level has no level properties, the loop is skipped and every
                    ' condition passes.
                    If NextLevel.LevelProperties.Count > 0 Then
                        ' For all conditions
                        For MemberPropertyCounter = 0 To mvarMemberPropertyConditions.Count - 1
                            PropertyFound = False
                            If mvarMemberPropertyConditions(MemberPropertyCounter).MemberPropertyName = "MEMBER_KEY" Or mvarMemberPropertyConditions(MemberPropertyCounter).MemberPropertyName = "MEMBER_NAME" Or mvarMemberPropertyConditions(MemberPropertyCounter).MemberPropertyName = "MEMBER_CAPTION" Or mvarMemberPropertyConditions(MemberPropertyCounter).MemberPropertyName = "MEMBER_UNIQUE_NAME" Then
                                PropertyFound = True
                            Else
                                ' Check if search property exists as level property
                                For PropIndex = 0 To NextLevel.LevelProperties.Count - 1
                                    If mvarMemberPropertyConditions(MemberPropertyCounter).MemberPropertyName = NextLevel.LevelProperties(PropIndex).Caption Then
                                        PropertyFound = True
                                        Exit For
                                    End If
                                Next
                            End If
                            ' One unmatched condition makes the whole condition invalid, and the
                            ' remaining conditions are not checked.
                            If PropertyFound = False Then
                                Return False
                            End If
                        Next
                    End If
                Else
                    ' Reached when the index is in range but the Levels collection returns Nothing
                    ' for it.
                    Return False
                End If
            End If

            Return True
        End Get
    End Property
End Class

''' <summary>
''' This is a typed list over CollectionBase. The type checks run in the On* hooks before each
''' change, and the events fire from the On*Complete hooks after it.
''' </summary>
Public Class MemberSearchConditions
    Inherits CollectionBase

    ''A call back when an element is added
    Public Delegate Sub OnElementAddEventHandler(ByRef Element As MemberSearchCondition)
    ''' <summary>
    ''' RaiseEvent passes a converted value, so a handler that reassigns the ByRef argument changes
    ''' only a temporary copy, not the stored item.
    ''' </summary>
    Public Event OnElementAdd As OnElementAddEventHandler

    ''A call back when a element is removed
    Public Delegate Sub OnElementRemoveEventHandler(ByRef Element As MemberSearchCondition)
    Public Event OnElementRemove As OnElementRemoveEventHandler

    ''A call back when elements are cleared
    Public Delegate Sub OnElementsClearEventHandler()
    Public Event OnElementsClear As OnElementsClearEventHandler

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Example: start members at depths 2, 2 and 3 give False at the third condition, while an
    ''' empty collection gives True.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim Condition As MemberSearchCondition
            Dim MemberLevel As Integer

            If Count = 0 Then
                Return True
            End If

            ' The first condition's depth is the reference that every other condition must match.
            MemberLevel = Item(0).StartMember.LevelDepth

            For Each Condition In Me
                If Condition.IsValid = False Then Return False
                If Condition.StartMember.LevelDepth <> MemberLevel Then Return False
            Next

            Return True
        End Get
    End Property

    Private mvarIsMultiple As Boolean = False
    Public Property isMulitple() As Boolean
        Get
            Return mvarIsMultiple
        End Get
        Set(ByVal value As Boolean)
            mvarIsMultiple = value
        End Set
    End Property

    ''' <summary>
    ''' The index goes straight to the inner list, so any index outside 0 to Count - 1 raises
    ''' ArgumentOutOfRangeException.
    ''' </summary>
    Default Public Property Item(ByVal Index As Integer) As MemberSearchCondition
        Get

            Item = List(Index)
        End Get
        Set(ByVal Value As MemberSearchCondition)

            ' Replacing an item runs OnValidate and OnSet. OnSetComplete is not overridden, so no
            ' event is raised for a replacement.
            List(Index) = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the new item's index. OnValidate and OnInsert run first, and OnElementAdd fires only
    ''' once the item is in the list.
    ''' </summary>
    Public Function Add(ByVal Value As MemberSearchCondition) As Integer

        Return List.Add(Value)
    End Function

    Public Function IndexOf(ByVal Value As MemberSearchCondition) As Integer
        Return List.IndexOf(Value)
    End Function

    Public Sub Insert(ByVal Index As Integer, ByVal Value As MemberSearchCondition)
        List.Insert(Index, Value)
    End Sub

    ''' <summary>
    ''' CollectionBase throws ArgumentException when the value is not in the list; OnElementRemove
    ''' fires only after a successful removal.
    ''' </summary>
    Public Sub Remove(ByVal Value As MemberSearchCondition)

        List.Remove(Value)
    End Sub

    Public Function Contains(ByVal Value As MemberSearchCondition) As Boolean

        Contains = List.Contains(Value)
    End Function


    Protected Overrides Sub OnInsert(ByVal Index As Integer, ByVal Value As Object)

        ' The argument passed in as Value must evaluate to
        ' a MemberSearchCondition for this collection.
        If Value.GetType().Name <> "MemberSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition.", "Value")
        End If

    End Sub

    Protected Overrides Sub OnRemove(ByVal Index As Integer, ByVal Value As Object)

        ' The argument passed in as Value must evaluate to
        ' a MemberSearchCondition for this collection.
        If Value.GetType().Name <> "MemberSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition.", "Value")
        End If

    End Sub

    Protected Overrides Sub OnSet(ByVal Index As Integer, ByVal oldValue As Object, ByVal newValue As Object)

        ' The argument passed in as Value must evaluate to
        ' a MemberSearchCondition for this collection.
        If newValue.GetType().Name <> "MemberSearchCondition" Then
            Throw New ArgumentException("newValue must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition.", "newValue")
        End If

    End Sub

    Protected Overrides Sub OnValidate(ByVal Value As Object)

        ' The argument passed in as Value must evaluate to
        ' a MemberSearchCondition for this collection.
        If Value.GetType().Name <> "MemberSearchCondition" Then
            Throw New ArgumentException("Value must be of type GarroTix.Connectors.MSOlap80.AdomdInterop.Server.MemberSearchCondition.")
        End If

    End Sub

    Protected Overrides Sub OnInsertComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementAdd(CType(value, MemberSearchCondition))
    End Sub
    Protected Overrides Sub OnRemoveComplete(ByVal index As Integer, ByVal value As Object)
        RaiseEvent OnElementRemove(CType(value, MemberSearchCondition))
    End Sub
    ''' <summary>
    ''' Clear raises OnElementsClear once, with no OnElementRemove for each item.
    ''' </summary>
    Protected Overrides Sub OnClearComplete()
        RaiseEvent OnElementsClear()
    End Sub

End Class
