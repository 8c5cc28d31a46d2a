' Holds one member search: where it starts (a Level, or a Heirarchy in one constructor), which
' member property it compares, the operator and condition types, the value to match, a result cap
' and optional member-property sub-conditions. Every constructor picks the compared property in
' the same way: on an ORACLE server it is Properties("CAPTION"), otherwise Name or the name
' supplied. IsValid checks the sub-conditions against the start level's properties, and
' LevelSearchConditions.IsValid calls it for each condition in a set.
Option Strict On
Option Explicit On 

Public Class LevelSearchCondition

    Private mvarStartLevel As Level
    Private mvarPropertyName As String
    Private mvarOperatorType As SearchOperatorTypeEnum
    Private mvarConditionType As SearchConditionTypeEnum
    Private mvarSearchValue As String
    ''' <summary>
    ''' Zero is what the constructors without a MaxCount argument store; only the MaxCount setter
    ''' keeps the value at zero or above.
    ''' </summary>
    Private mvarMaxCount As Integer
    ''' <summary>
    ''' The constructors that take MemberPropertyConditions keep the caller's instance, so
    ''' conditions the caller adds to it later also count here.
    ''' </summary>
    Private mvarMemberPropertyConditions As MemberPropertySearchConditions
    ''' <summary>
    ''' Set only by the Heirarchy constructor; that constructor leaves mvarStartLevel Nothing, and
    ''' the Level constructors leave this field Nothing.
    ''' </summary>
    Private mvarStartHeirarchy As Heirarchy

    ''' <summary>
    ''' StartLevel stays Nothing for conditions built here, and the result cap starts at zero with
    ''' an empty sub-condition list.
    ''' </summary>
    Sub New(ByRef StartHeirarchy As Heirarchy, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String)
        mvarStartHeirarchy = StartHeirarchy
        ' ORACLE members are matched on their caption property; members on other servers are
        ' matched on their name.
        If StartHeirarchy.ServerType = OlapServerType.ORACLE Then
            mvarPropertyName = "Properties(""CAPTION"")"
        Else
            mvarPropertyName = "Name"
        End If
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = 0
        mvarMemberPropertyConditions = New MemberPropertySearchConditions
    End Sub

    Sub New(ByRef StartLevel As Level, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String)
        mvarStartLevel = StartLevel
        If StartLevel.ServerType = OlapServerType.ORACLE Then
            mvarPropertyName = "Properties(""CAPTION"")"
        Else
            mvarPropertyName = "Name"
        End If
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = 0
        mvarMemberPropertyConditions = New MemberPropertySearchConditions
    End Sub

    ''' <summary>
    ''' MaxCount is stored as given here, so a negative value stays negative; only the property
    ''' setter turns negatives into zero.
    ''' </summary>
    Sub New(ByRef StartLevel As Level, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer)
        mvarStartLevel = StartLevel
        If StartLevel.ServerType = OlapServerType.ORACLE Then
            mvarPropertyName = "Properties(""CAPTION"")"
        Else
            mvarPropertyName = "Name"
        End If
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = New MemberPropertySearchConditions
    End Sub

    Sub New(ByRef StartLevel As Level, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartLevel = StartLevel
        If StartLevel.ServerType = OlapServerType.ORACLE Then
            mvarPropertyName = "Properties(""CAPTION"")"
        Else
            mvarPropertyName = "Name"
        End If
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = 0
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    Sub New(ByRef StartLevel As Level, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartLevel = StartLevel
        If StartLevel.ServerType = OlapServerType.ORACLE Then
            mvarPropertyName = "Properties(""CAPTION"")"
        Else
            mvarPropertyName = "Name"
        End If
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    ''' <summary>
    ''' On an ORACLE server the PropertyName argument is overwritten with the caption property, so
    ''' the caller's name is used only for other servers; because it is ByVal, the caller's variable
    ''' is unchanged.
    ''' </summary>
    Sub New(ByRef StartLevel As Level, ByVal PropertyName As String, ByVal OperatorType As SearchOperatorTypeEnum, ByVal ConditionType As SearchConditionTypeEnum, ByVal SearchValue As String, ByVal MaxCount As Integer, ByRef MemberPropertyConditions As MemberPropertySearchConditions)
        mvarStartLevel = StartLevel
        If StartLevel.ServerType = OlapServerType.ORACLE Then
            PropertyName = "Properties(""CAPTION"")"
        End If
        mvarPropertyName = PropertyName
        mvarOperatorType = OperatorType
        mvarConditionType = ConditionType
        mvarSearchValue = SearchValue
        mvarMaxCount = MaxCount
        mvarMemberPropertyConditions = MemberPropertyConditions
    End Sub

    Public ReadOnly Property StartLevel() As Level
        Get
            StartLevel = mvarStartLevel
        End Get
    End Property

    Public ReadOnly Property StartHeirarchy() As Heirarchy
        Get
            Return mvarStartHeirarchy
        End Get
    End Property

    ''' <summary>
    ''' True as soon as one sub-condition exists; IsValid returns True at once when this is False.
    ''' </summary>
    Public ReadOnly Property IncludesMemberProperties() As Boolean
        Get
            Return (mvarMemberPropertyConditions.Count > 0)
        End Get
    End Property

    Public ReadOnly Property OperatorType() As SearchOperatorTypeEnum
        Get
            OperatorType = mvarOperatorType
        End Get
    End Property

    Public ReadOnly Property PropertyName() As String
        Get
            PropertyName = mvarPropertyName
        End Get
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
            ' Example: setting -5 stores 0, while setting 10 stores 10.
            If Value >= 0 Then
                mvarMaxCount = Value
            Else
                mvarMaxCount = 0
            End If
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
    ''' Each sub-condition name must be one of four standard member properties or equal the Caption
    ''' of one of the start level's properties. Example: names MEMBER_KEY and Color against captions
    ''' Size and Color pass, the first at J = 0 and the second at J = 1, while a name Weight finds
    ''' no match and the result is False.
    ''' </summary>
    Public ReadOnly Property IsValid() As Boolean
        Get
            Dim I As Integer
            Dim J As Integer
            Dim bFound As Boolean

            If Not IncludesMemberProperties Then
                'no member property conditions
                Return True
            End If

            ' With no level properties these loops never run, so the sub-conditions go unchecked
            ' and the result is True.
            If StartLevel.LevelProperties.Count > 0 Then
                For I = 0 To mvarMemberPropertyConditions.Count - 1
                    bFound = False
                    For J = 0 To StartLevel.LevelProperties.Count - 1
                        ' The four fixed names are tested inside the J loop, so they match on its
                        ' first pass at J = 0.
                        If mvarMemberPropertyConditions(I).MemberPropertyName = "MEMBER_KEY" Or _
                           mvarMemberPropertyConditions(I).MemberPropertyName = "MEMBER_NAME" Or _
                           mvarMemberPropertyConditions(I).MemberPropertyName = "MEMBER_CAPTION" Or _
                           mvarMemberPropertyConditions(I).MemberPropertyName = "MEMBER_UNIQUE_NAME" Then
                            bFound = True
                            Exit For
                        End If
                        If mvarMemberPropertyConditions(I).MemberPropertyName = StartLevel.LevelProperties.Item(J).Caption Then
                            bFound = True
                            Exit For
                        End If
                    Next J
                    ' One unmatched sub-condition is enough to make the whole condition invalid.
                    If Not bFound Then
                        Return False
                    End If
                Next I
            End If

            Return True
        End Get
    End Property


End Class
