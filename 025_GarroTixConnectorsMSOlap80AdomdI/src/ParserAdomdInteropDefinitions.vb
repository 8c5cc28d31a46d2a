' Model objects used while building MDX text from server metadata. ParserLevel groups ParserMember
' entries under one hierarchy level. ParserMember turns a level or hierarchy name into a
' member-set expression. ParserMemberProperty wraps a server LevelProperty or MemberProperty and
' reads every name through that object when asked, whereas ParserMemberProperty1 holds the same
' names as plain settable strings. Both property classes turn their ParserFilterConditions into a
' chained comparison string. Calculated-member and measure text is emitted as pipe-terminated
' tokens whose fallback value depends on whether the server is MSOLAPServer_2000.
Option Explicit On
Option Strict On
Imports GarroTix.Strings
''' <summary>
''' Holds one level of a hierarchy, identified by the hierarchy's and level's unique names and a
''' depth, together with its own collection of members.
''' </summary>
Public Class ParserLevel

    Private mvarHierarchyUniqueName As String
    Private mvarUniqueName As String
    Private mvarLevelDepth As Integer
    ''' <summary>
    ''' The member collection is created in the constructor and only exposed read-only, so callers
    ''' add members through the collection rather than replacing it.
    ''' </summary>
    Private mvarParserMembers As ParserMembers
    Public Sub New(ByVal MyHierarchyUniqueName As String, ByVal MyUniqueName As String, ByVal MyLevelDepth As Integer)
        MyBase.New()
        mvarHierarchyUniqueName = MyHierarchyUniqueName
        mvarUniqueName = MyUniqueName
        mvarLevelDepth = MyLevelDepth
        mvarParserMembers = New ParserMembers()
    End Sub

    ''' <summary>
    ''' Inclusion and visibility both start True, so a newly built level counts as included and
    ''' shown until a caller clears either flag.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = value
        End Set
    End Property
    Private mvarVisible As Boolean = True
    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = value
        End Set
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return mvarHierarchyUniqueName
        End Get
    End Property
    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property
    Public ReadOnly Property LevelDepth() As Integer
        Get
            Return mvarLevelDepth
        End Get
    End Property
    Public ReadOnly Property ParserMembers() As ParserMembers
        Get
            Return mvarParserMembers
        End Get
    End Property
    Friend Sub ArrangeMembers()
        If mvarParserMembers Is Nothing Then Exit Sub
        If mvarParserMembers.Count <= 0 Then Exit Sub
        If mvarParserMembers.Count <= 1 Then Exit Sub
    End Sub
    Friend Function GetMdxCommand() As String
        Dim MyReturn As String = ""
        If mvarParserMembers Is Nothing Then Return MyReturn
        If mvarParserMembers.Count <= 0 Then Return MyReturn
        If mvarParserMembers.Count <= 1 Then Return MyReturn
        Dim MyMember As ParserMember
        For Each MyMember In mvarParserMembers

        Next

        Return MyReturn
    End Function

End Class
''' <summary>
''' One selectable item whose stored unique name, after the constructor's suffix rule, is exactly
''' the text GetMdxCommand hands back.
''' </summary>
Public Class ParserMember

    Private mvarUniqueName As String
    Private mvarObjectType As ParserObjectEnum
    Private mvarObjectID As String
    ''' <summary>
    ''' Level and Hierarchy entries get a set function appended to the name: ".AllMembers" when
    ''' useAllMembers is True (the default) and ".Members" otherwise; all other object types keep
    ''' the name unchanged. For example, a Level named "[Time].[Year]" built with useAllMembers
    ''' False stores "[Time].[Year].Members". The suffix is fixed at construction, so changing
    ''' IsAllMember later does not alter UniqueName.
    ''' </summary>
    Public Sub New(ByVal MyUniqueName As String, ByVal MyObjectType As ParserObjectEnum, ByVal MyObjectID As String, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        MyBase.New()
        ' The flags are stored as given; the suffix logic below reads the parameter, not these
        ' public fields.
        IsAllMember = useAllMembers
        IsShortNAme = useShortName
        If MyObjectType = ParserObjectEnum.Level Then
            If useAllMembers Then
                MyUniqueName += ".AllMembers"
            Else
                MyUniqueName += ".Members"
            End If
        End If
        If MyObjectType = ParserObjectEnum.Hierarchy Then
            If useAllMembers Then
                MyUniqueName += ".AllMembers"
            Else
                MyUniqueName += ".Members"
            End If
        End If
        mvarUniqueName = MyUniqueName
        mvarObjectType = MyObjectType
        mvarObjectID = MyObjectID
        ' The three WITH fragments start as empty strings rather than Nothing, so readers can
        ' concatenate them without a null check until something assigns them.
        mvarWithExpression = ""
        mvarWithMemberExpression = ""
        mvarWithSetExpression = ""
    End Sub

    Public IsAllMember As Boolean = True
    Public IsShortNAme As Boolean = True

    ''' <summary>
    ''' Like ParserLevel, a member starts included and visible.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = value
        End Set
    End Property
    Private mvarVisible As Boolean = True
    Public Property IsVisible() As Boolean
        Get
            Return mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = value
        End Set
    End Property

    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property
    Public ReadOnly Property ObjectType() As ParserObjectEnum
        Get
            Return mvarObjectType
        End Get
    End Property
    Public ReadOnly Property ObjectID() As String
        Get
            Return mvarObjectID
        End Get
    End Property
    ''' <summary>
    ''' Returns the stored unique name, including any ".AllMembers" or ".Members" suffix added by
    ''' the constructor.
    ''' </summary>
    Friend Function GetMdxCommand() As String
        Return mvarUniqueName
    End Function
    ''' <summary>
    ''' Friend setters let code in this assembly attach WITH-clause text; this class only stores the
    ''' three fragments and does not combine them.
    ''' </summary>
    Friend Property WithExpression() As String
        Get
            Return mvarWithExpression
        End Get
        Set(ByVal Value As String)
            mvarWithExpression = value
        End Set
    End Property
    Private mvarWithExpression As String
    Friend Property WithMemberExpression() As String
        Get
            Return mvarWithMemberExpression
        End Get
        Set(ByVal Value As String)
            mvarWithMemberExpression = value
        End Set
    End Property
    Private mvarWithMemberExpression As String
    Friend Property WithSetExpression() As String
        Get
            Return mvarWithSetExpression
        End Get
        Set(ByVal Value As String)
            mvarWithSetExpression = value
        End Set
    End Property
    Private mvarWithSetExpression As String
End Class
''' <summary>
''' Wraps a server LevelProperty or MemberProperty and resolves each name through that object on
''' every read, so the values follow the source rather than a copy taken at construction.
''' </summary>
Public Class ParserMemberProperty

    ''' <summary>
    ''' The axis starts as AxisIndexUndefined until a caller places the property on an axis.
    ''' </summary>
    Private mvarAxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined
    ''' <summary>
    ''' Typed as Object so one field can hold either wrapped type; each getter below tests the
    ''' runtime type to pick the cast.
    ''' </summary>
    Private mvarSource As Object
    ''' <summary>
    ''' Both constructors store the source and clear IncludeInMeasure; neither assigns the ByRef
    ''' parameter, so the caller's variable is left as it was.
    ''' </summary>
    Public Sub New(ByRef MyMemberProperty As Server.MemberProperty)
        MyBase.New()
        mvarSource = MyMemberProperty
        mvarIncludeInMeasure = False
    End Sub
    Public Sub New(ByRef MyLevelProperty As Server.LevelProperty)
        MyBase.New()
        mvarSource = MyLevelProperty
        mvarIncludeInMeasure = False
    End Sub

    Public Property AxisIndex() As ParserAxisIndex
        Get
            Return mvarAxisIndex
        End Get
        Set(ByVal Value As ParserAxisIndex)
            mvarAxisIndex = value
        End Set
    End Property

    ''' <summary>
    ''' The type test is an exact match through GetType Is, so a source whose runtime type is a
    ''' subclass of either wrapped type matches no case and yields "". DisplayName and Name both
    ''' return the source's Name.
    ''' </summary>
    Public ReadOnly Property DisplayName() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Name
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Name
                End Select
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property Name() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Name
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Name
                End Select
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Exposes the wrapped object as Object; callers must test its type themselves, as the getters
    ''' here do.
    ''' </summary>
    Public ReadOnly Property Source() As Object
        Get
            Return mvarSource
        End Get
    End Property
    ''' <summary>
    ''' Always reports MemberProperty, whichever of the two server types is wrapped.
    ''' </summary>
    Public ReadOnly Property ObjectType() As ParserObjectEnum
        Get
            Return ParserObjectEnum.MemberProperty
        End Get
    End Property
    ''' <summary>
    ''' With no recognised source this falls back to GuidHelper.GetGUID(False, True) instead of the
    ''' empty string the other name getters return.
    ''' </summary>
    Public ReadOnly Property ObjectID() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).ObjectID
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).ObjectID
                End Select
            End If
            Return GuidHelper.GetGUID(False, True)
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing for a missing or unrecognised source; ShortToolTip and GetMeasure check for
    ''' Nothing to skip their level-based steps.
    ''' </summary>
    Public ReadOnly Property Level() As Server.Level
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Level
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Level
                End Select
            End If
            Return Nothing
        End Get
    End Property
    ''' <summary>
    ''' The unique-name getters use the same type dispatch and return "" when the source is missing
    ''' or of another type.
    ''' </summary>
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Dimension.UniqueName
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Dimension.UniqueName
                End Select
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Heirarchy.UniqueName
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Heirarchy.UniqueName
                End Select
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property LevelUniqueName() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).Level.UniqueName
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).Level.UniqueName
                End Select
            End If
            Return ""
        End Get
    End Property
    Public ReadOnly Property PropertyUniqueName() As String
        Get
            If (Not (mvarSource Is Nothing)) Then
                Select Case True
                    Case mvarSource.GetType Is GetType(Server.LevelProperty)
                        Return CType(mvarSource, Server.LevelProperty).UniqueName
                    Case mvarSource.GetType Is GetType(Server.MemberProperty)
                        Return CType(mvarSource, Server.MemberProperty).UniqueName
                End Select
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' Builds a comparison chain from FilterConditions. The first condition gives the property
    ''' unique name, an operator and the quoted value, and each later one is prefixed by its
    ''' connector keyword on its own line. Example: with PropertyUniqueName "[P].[Color]", a first
    ''' condition Equal "Red" and a second with connector Or and operator Different "Blue", the
    ''' result is [P].[Color] = "Red", a newline, OR, a newline, then a space and [P].[Color]
    ''' &lt;&gt; "Blue". With no conditions the result is "".
    ''' </summary>
    Public ReadOnly Property FilterExpression() As String
        Get
            Dim MyResult As String = ""
            If FilterConditions Is Nothing Then Return MyResult
            If FilterConditions.Count <= 0 Then Return MyResult
            Dim MyId As Integer = 0
            Dim MyFilterCondition As ParserFilterCondition
            For Each MyFilterCondition In FilterConditions
                ' The first condition's connector is never consulted, because nothing comes before
                ' it to join.
                If MyId = 0 Then
                    MyResult = PropertyUniqueName
                    'ParserParameterOperator
                    Select Case MyFilterCondition.FilterOperator
                        ' An operator value outside these six adds no symbol, leaving the property
                        ' name directly followed by the quoted value.
                        Case ParserParameterOperator.OperatorLess : MyResult += " <"
                        Case ParserParameterOperator.OperatorLessOrEqual : MyResult += " <="
                        Case ParserParameterOperator.OperatorEqual : MyResult += " ="
                        Case ParserParameterOperator.OperatorMoreOrEqual : MyResult += " >="
                        Case ParserParameterOperator.OperatorMore : MyResult += " >"
                        Case ParserParameterOperator.OperatorDifferent : MyResult += " <>"
                    End Select
                    ' The value is placed between double quotes exactly as stored in the
                    ' condition.
                    MyResult += " " + ControlChars.Quote + MyFilterCondition.FilterExpression + ControlChars.Quote
                Else
                    'ParserParameterExpressionConnector
                    Select Case MyFilterCondition.FilterExpressionConnector
                        'ExpressionNone, And, Or, AndNot, OrNot
                        Case ParserParameterExpressionConnector.ExpressionNone : MyResult += ControlChars.NewLine + " " + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionAnd : MyResult += ControlChars.NewLine + "AND" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionOr : MyResult += ControlChars.NewLine + "OR" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionAndNot : MyResult += ControlChars.NewLine + "AND NOT" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionOrNot : MyResult += ControlChars.NewLine + "OR NOT" + ControlChars.NewLine
                    End Select
                    ' After the connector (ExpressionNone contributes only a newline, a space and
                    ' a newline, with no keyword), the property name is repeated with a leading
                    ' space for every further condition.
                    MyResult += " " + PropertyUniqueName
                    'ParserParameterOperator
                    Select Case MyFilterCondition.FilterOperator
                        Case ParserParameterOperator.OperatorLess : MyResult += " <"
                        Case ParserParameterOperator.OperatorLessOrEqual : MyResult += " <="
                        Case ParserParameterOperator.OperatorEqual : MyResult += " ="
                        Case ParserParameterOperator.OperatorMoreOrEqual : MyResult += " >="
                        Case ParserParameterOperator.OperatorMore : MyResult += " >"
                        Case ParserParameterOperator.OperatorDifferent : MyResult += " <>"
                    End Select
                    MyResult += " " + ControlChars.Quote + MyFilterCondition.FilterExpression + ControlChars.Quote
                End If
                ' The counter only separates the first iteration from the rest.
                MyId += 1
            Next

            Return MyResult
        End Get
    End Property
    ''' <summary>
    ''' Created eagerly, and the getter recreates it if it is ever Nothing, so FilterConditions
    ''' never returns Nothing here.
    ''' </summary>
    Private mvarFilterConditions As New ParserFilterConditions
    Public ReadOnly Property FilterConditions() As ParserFilterConditions
        Get
            If mvarFilterConditions Is Nothing Then mvarFilterConditions = New ParserFilterConditions
            Return mvarFilterConditions
        End Get
    End Property

    ''' <summary>
    ''' The tooltip is built on first read and cached in this field; later reads return the cached
    ''' text even if the source's names change.
    ''' </summary>
    Private mvarShortToolTip As String = ""
    Public ReadOnly Property ShortToolTip() As String
        Get
            ' Because "Name: " is always appended, the field is non-empty after the first read, so
            ' the text is built only once. When Level is available, dimension, hierarchy and level
            ' lines follow, with the level shown by its Caption rather than its Name.
            If mvarShortToolTip.Equals("") Then
                mvarShortToolTip += "Name: " + Name
                If (Not (Level Is Nothing)) Then
                    mvarShortToolTip += ControlChars.NewLine
                    mvarShortToolTip += "Dimension : " + CType(Level.Dimension, Server.BaseObject).Name + ControlChars.NewLine
                    mvarShortToolTip += "Hierarchy : " + CType(Level.Heirarchy, Server.BaseObject).Name + ControlChars.NewLine
                    mvarShortToolTip += "Level : " + CType(Level, Server.BaseOlapElement).Caption
                End If
            End If
            Return mvarShortToolTip
        End Get
    End Property
    ''' <summary>
    ''' A stored flag that both constructors set to False.
    ''' </summary>
    Public Property IncludeInMeasure() As Boolean
        Set(ByVal Value As Boolean)
            mvarIncludeInMeasure = Value
        End Set
        Get
            Return mvarIncludeInMeasure
        End Get
    End Property
    Private mvarIncludeInMeasure As Boolean
    ''' <summary>
    ''' Default indexed property that builds a measure unique name; a Nothing or empty argument
    ''' falls back to this property's Name. Example: with Name "Color", an argument of "" gives
    ''' "[Measures].[Color]" and "Hue" gives "[Measures].[Hue]". Because it is Default, obj("Hue")
    ''' reads it.
    ''' </summary>
    Default Public ReadOnly Property MeasureUniqueName(ByVal MyName As String) As String
        Get
            If MyName Is Nothing OrElse MyName = "" Then
                Return "[Measures].[" + Me.Name + "]"
            Else
                Return "[Measures].[" + MyName + "]"
            End If
        End Get
    End Property
    ''' <summary>
    ''' Emits a calculated-member definition as pipe-terminated tokens: MEMBER, the given name, AS,
    ''' an opening quote, then an IIf. The IIf returns this property's value for the hierarchy's
    ''' current member when that member sits at this property's level, and a fallback value
    ''' otherwise.
    ''' </summary>
    Public ReadOnly Property WithMemberExpression(ByVal MyUniqueName As String) As String
        Get
            Dim MyResult As String = ""
            MyResult += "MEMBER|"
            MyResult += MyUniqueName + "|"
            MyResult += "AS|"
            MyResult += "'|"
            MyResult += "IIf|"
            MyResult += "(|"
            ' The level test compares the current member's level Name with the wrapped level's
            ' Name as a quoted string literal.
            MyResult += HierarchyUniqueName + ".CurrentMember.Level.Name=" + ControlChars.Quote + CType(Level, Server.BaseObject).Name + ControlChars.Quote
            MyResult += ",|"
            MyResult += HierarchyUniqueName + ".CurrentMember.Properties(" + ControlChars.Quote + Name + ControlChars.Quote + ")"
            ' The fallback is an empty string literal for MSOLAPServer_2000 and NULL for other
            ' server types. If casting Source to LevelProperty or reading its server throws, for
            ' instance because Source is not convertible to LevelProperty, the empty-string form
            ' is used.
            Try
                Dim MyLevelProperty As Server.LevelProperty = CType(Source, Server.LevelProperty)
                If MyLevelProperty.Server.ServerType = Server.OlapServerType.MSOLAPServer_2000 Then
                    MyResult += ",""""|"
                Else
                    MyResult += ",NULL|"
                End If
            Catch ex As Exception
                MyResult += ",""""|"
            End Try
            ' Closes the IIf, adds an empty token, then the closing quote token.
            MyResult += ")|"
            MyResult += "|"
            MyResult += "'|"
            Return MyResult
        End Get
    End Property
    ''' <summary>
    ''' Used by GetMeasure for parent-child hierarchies. It builds the same " (MP)" measure on the
    ''' first default measure group of the cube's measure level, but its expression is the bare
    ''' current-member property lookup, with no IIf level test and no fallback. It returns Nothing
    ''' when the level or measure level is missing, or when the measure level has no default groups.
    ''' </summary>
    Private Function GetMeasureParentChilde() As Server.Measure
        Dim MyResult As String = ""
        Dim MyMeasure As Server.Measure = Nothing
        Dim MyMeasuresLevel As Server.Level = Nothing
        If Level Is Nothing Then Return MyMeasure
        MyMeasuresLevel = Level.Cube.MeasureLevel
        If MyMeasuresLevel Is Nothing Then Return MyMeasure
        If MyMeasuresLevel.DefaultMeasureGroups Is Nothing Then Return MyMeasure
        If MyMeasuresLevel.DefaultMeasureGroups.Count <= 0 Then Return MyMeasure

        ' Only the first default measure group is taken as the new measure's group.
        Dim MyMeasureGroup As Server.CPMeasureGroup = MyMeasuresLevel.DefaultMeasureGroups(0)
        MyMeasure = New Server.Measure(MyMeasureGroup, Server.MeasureScopeEnum.UserDefined)

        MyMeasure.OlapType = CType(3, Server.OlapType)
        ' Name, UniqueName and caption all append " (MP)" to the property name, so "Color" becomes
        ' "[Measures].[Color (MP)]"; GetMeasure uses the same naming, so both paths yield the same
        ' unique name for a given property.
        MyMeasure.Name = Name + " (MP)"
        MyMeasure.UniqueName = "[Measures].[" + Name + " (MP)]"
        MyMeasure.MemberCaption = Name + " (MP)"
        MyMeasure.MemberChildrenCardinality = 0
        MyMeasure.MemberDefault = False                           'As Boolean
        ' The expression is the property read for the current member, ending in a pipe like the
        ' other token streams.
        MyResult += HierarchyUniqueName + ".CurrentMember.Properties(" + ControlChars.Quote + Name + ControlChars.Quote + ")"
        MyResult += "|"
        MyMeasure.MemberExpression = MyResult
        MyMeasure.MemberKey = ""
        MyMeasure.MemberIsPlaceholder = False
        MyMeasure.MemberIsData = False
        MyMeasure.IsMemberProperty = True
        Return MyMeasure
    End Function
    ''' <summary>
    ''' Builds a user-defined measure that surfaces this property's value. It returns Nothing when
    ''' Level is missing, hands parent-child hierarchies to GetMeasureParentChilde, and otherwise
    ''' needs the cube's measure level to have at least one default measure group. The expression is
    ''' IIf(current member at this level, property value, fallback), with the same fallback rule as
    ''' WithMemberExpression but without the MEMBER/AS wrapper.
    ''' </summary>
    Public Function GetMeasure() As Server.Measure
        Dim MyResult As String = ""
        Dim MyMeasure As Server.Measure = Nothing
        Dim MyMeasuresLevel As Server.Level = Nothing
        If Level Is Nothing Then Return MyMeasure
        ' The parent-child branch comes before the measure-level checks because
        ' GetMeasureParentChilde repeats those checks itself.
        If Level.Heirarchy.IsParentChildHierarchy Then
            MyMeasure = GetMeasureParentChilde()
            Return MyMeasure
        End If

        MyMeasuresLevel = Level.Cube.MeasureLevel
        If MyMeasuresLevel Is Nothing Then Return MyMeasure
        If MyMeasuresLevel.DefaultMeasureGroups Is Nothing Then Return MyMeasure
        If MyMeasuresLevel.DefaultMeasureGroups.Count <= 0 Then Return MyMeasure

        Dim MyMeasureGroup As Server.CPMeasureGroup = MyMeasuresLevel.DefaultMeasureGroups(0)
        MyMeasure = New Server.Measure(MyMeasureGroup, Server.MeasureScopeEnum.UserDefined)

        MyMeasure.OlapType = CType(3, Server.OlapType)
        MyMeasure.Name = Name + " (MP)"
        MyMeasure.UniqueName = "[Measures].[" + Name + " (MP)]"
        MyMeasure.MemberCaption = Name + " (MP)"
        MyMeasure.MemberChildrenCardinality = 0
        MyMeasure.MemberDefault = False                           'As Boolean

        MyResult += "IIf|"
        MyResult += "(|"
        MyResult += HierarchyUniqueName + ".CurrentMember.Level.Name=" + ControlChars.Quote + CType(Level, Server.BaseObject).Name + ControlChars.Quote
        MyResult += ",|"
        MyResult += HierarchyUniqueName + ".CurrentMember.Properties(" + ControlChars.Quote + Name + ControlChars.Quote + ")"
        ' The server type is read from the measure level's server rather than from Source, so no
        ' cast of Source to LevelProperty is involved on this path.
        If MyMeasuresLevel.Server.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2000 Then
            MyResult += ",""""|"
        Else
            MyResult += ",NULL|"
        End If

        MyResult += ")|"
        MyMeasure.MemberExpression = MyResult
        MyMeasure.MemberKey = ""
        MyMeasure.MemberIsPlaceholder = False
        MyMeasure.MemberIsData = False
        MyMeasure.IsMemberProperty = True

        Return MyMeasure
    End Function
End Class
''' <summary>
''' Holds the same naming data as ParserMemberProperty as plain settable strings, with no server
''' object behind it.
''' </summary>
Public Class ParserMemberProperty1

    Public Sub New()
        MyBase.New()
    End Sub
    ''' <summary>
    ''' Chains to the parameterless constructor, sets ObjectType to MemberProperty (already the
    ''' field's default) and copies each supplied name; Name is not a parameter and stays "" until
    ''' set.
    ''' </summary>
    Public Sub New( _
                        ByVal MyObjectID As String _
                 , ByVal MyDisplayName As String _
                 , ByVal MyDimensionUniqueName As String _
                 , ByVal MyHierarchyUniqueName As String _
                 , ByVal MyLevelUniqueName As String _
                 , ByVal MyPropertyUniqueName As String _
         )
        Me.New()
        Me.mvarObjectType = GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjectEnum.MemberProperty
        Me.mvarObjectID = MyObjectID
        Me.mvarDisplayName = MyDisplayName
        Me.mvarDimensionUniqueName = MyDimensionUniqueName
        Me.mvarHierarchyUniqueName = MyHierarchyUniqueName
        Me.mvarLevelUniqueName = MyLevelUniqueName
        Me.mvarPropertyUniqueName = MyPropertyUniqueName
    End Sub

#Region "Properties"
    Private mvarObjectType As ParserObjectEnum = ParserObjectEnum.MemberProperty
    Public Property ObjectType() As ParserObjectEnum
        Set(ByVal Value As ParserObjectEnum)
            Me.mvarObjectType = Value
        End Set
        Get
            Return Me.mvarObjectType
        End Get
    End Property
    ''' <summary>
    ''' No explicit initial value, so the axis holds the enum's zero value.
    ''' </summary>
    Private mvarAxisIndex As ParserAxisIndex
    Public Property AxisIndex() As ParserAxisIndex
        Set(ByVal Value As ParserAxisIndex)
            Me.mvarAxisIndex = Value
        End Set
        Get
            Return Me.mvarAxisIndex
        End Get
    End Property

    Private mvarObjectID As String = ""
    Public Property ObjectID() As String
        Set(ByVal Value As String)
            Me.mvarObjectID = Value
        End Set
        Get
            Return mvarObjectID
        End Get
    End Property
    Private mvarDisplayName As String = ""
    Public Property DisplayName() As String
        Set(ByVal Value As String)
            Me.mvarDisplayName = Value
        End Set
        Get
            Return mvarDisplayName
        End Get
    End Property
    Private mvarName As String = ""
    Public Property Name() As String
        Set(ByVal Value As String)
            Me.mvarName = Value
        End Set
        Get
            Return mvarName
        End Get
    End Property
    Private mvarDimensionUniqueName As String = ""
    Public Property DimensionUniqueName() As String
        Set(ByVal Value As String)
            Me.mvarDimensionUniqueName = Value
        End Set
        Get
            Return mvarDimensionUniqueName
        End Get
    End Property
    Private mvarHierarchyUniqueName As String = ""
    Public Property HierarchyUniqueName() As String
        Set(ByVal Value As String)
            Me.mvarHierarchyUniqueName = Value
        End Set
        Get
            Return Me.mvarHierarchyUniqueName
        End Get
    End Property
    Private mvarLevelUniqueName As String = ""
    Public Property LevelUniqueName() As String
        Set(ByVal Value As String)
            Me.mvarLevelUniqueName = Value
        End Set
        Get
            Return mvarLevelUniqueName
        End Get
    End Property
    Private mvarPropertyUniqueName As String = ""
    Public Property PropertyUniqueName() As String
        Set(ByVal Value As String)
            Me.mvarPropertyUniqueName = Value
        End Set
        Get
            Return mvarPropertyUniqueName
        End Get
    End Property

    ''' <summary>
    ''' Same chain construction as ParserMemberProperty.FilterExpression, but it reads the stored
    ''' PropertyUniqueName string. Because FilterConditions can be set to Nothing here, the Nothing
    ''' check makes that case return "".
    ''' </summary>
    Public ReadOnly Property FilterExpression() As String
        Get
            Dim MyResult As String = ""
            If Me.FilterConditions Is Nothing Then Return MyResult
            If Me.FilterConditions.Count <= 0 Then Return MyResult
            Dim MyId As Integer = 0
            Dim MyFilterCondition As ParserFilterCondition
            For Each MyFilterCondition In Me.FilterConditions
                If MyId = 0 Then
                    MyResult = Me.PropertyUniqueName
                    'ParserParameterOperator
                    Select Case MyFilterCondition.FilterOperator
                        Case ParserParameterOperator.OperatorLess : MyResult += " <"
                        Case ParserParameterOperator.OperatorLessOrEqual : MyResult += " <="
                        Case ParserParameterOperator.OperatorEqual : MyResult += " ="
                        Case ParserParameterOperator.OperatorMoreOrEqual : MyResult += " >="
                        Case ParserParameterOperator.OperatorMore : MyResult += " >"
                        Case ParserParameterOperator.OperatorDifferent : MyResult += " <>"
                    End Select
                    MyResult += " " + ControlChars.Quote + MyFilterCondition.FilterExpression + ControlChars.Quote
                Else
                    'ParserParameterExpressionConnector
                    Select Case MyFilterCondition.FilterExpressionConnector
                        'ExpressionNone, And, Or, AndNot, OrNot
                        Case ParserParameterExpressionConnector.ExpressionNone : MyResult += ControlChars.NewLine + " " + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionAnd : MyResult += ControlChars.NewLine + "AND" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionOr : MyResult += ControlChars.NewLine + "OR" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionAndNot : MyResult += ControlChars.NewLine + "AND NOT" + ControlChars.NewLine
                        Case ParserParameterExpressionConnector.ExpressionOrNot : MyResult += ControlChars.NewLine + "OR NOT" + ControlChars.NewLine
                    End Select
                    MyResult += " " + Me.PropertyUniqueName
                    'ParserParameterOperator
                    Select Case MyFilterCondition.FilterOperator
                        Case ParserParameterOperator.OperatorLess : MyResult += " <"
                        Case ParserParameterOperator.OperatorLessOrEqual : MyResult += " <="
                        Case ParserParameterOperator.OperatorEqual : MyResult += " ="
                        Case ParserParameterOperator.OperatorMoreOrEqual : MyResult += " >="
                        Case ParserParameterOperator.OperatorMore : MyResult += " >"
                        Case ParserParameterOperator.OperatorDifferent : MyResult += " <>"
                    End Select
                    MyResult += " " + ControlChars.Quote + MyFilterCondition.FilterExpression + ControlChars.Quote
                End If
                MyId += 1
            Next

            Return MyResult
        End Get
    End Property
    Private mvarShortToolTip As String = ""
    ''' <summary>
    ''' Unlike ParserMemberProperty, this collection has a public setter and is not recreated, so
    ''' callers may replace it or set it to Nothing.
    ''' </summary>
    Private mvarFilterConditions As ParserFilterConditions = New ParserFilterConditions
    Public Property FilterConditions() As ParserFilterConditions
        Set(ByVal Value As ParserFilterConditions)
            Me.mvarFilterConditions = Value
        End Set
        Get
            Return mvarFilterConditions
        End Get
    End Property

    ''' <summary>
    ''' Cached on first read as "Name: " plus Name, with no dimension, hierarchy or level lines;
    ''' setting Name after the first read leaves the tooltip unchanged.
    ''' </summary>
    Public ReadOnly Property ShortToolTip() As String
        Get
            If Me.mvarShortToolTip.Equals("") Then
                Me.mvarShortToolTip += "Name: " + Me.Name
            End If
            Return Me.mvarShortToolTip
        End Get
    End Property


#End Region

End Class
