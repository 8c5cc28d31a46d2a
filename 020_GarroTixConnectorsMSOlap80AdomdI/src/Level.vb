' Represents one level of an OLAP cube hierarchy and reaches the dimension, cube, database, server
' and client through its owning hierarchy. Members load lazily and are cached in mvarMembers, and
' any non-empty cache short-circuits later calls. Members raises OnMemberCountAlert when
' Cardinality exceeds the alert limit and then runs a capped search. AdomdMembers tries a chain of
' loaders in turn and stops at the first that yields at least one member: LevelDef, then
' AdomdLevel with property copying, then ExtractMembers, then a metadata refresh followed by
' ExtractMembers on the connection, then Members. LevelDef finds the ADOMD level by walking cube,
' dimension, hierarchy and level names on the active connection.
Imports Microsoft.AnalysisServices.AdomdClient

Partial Public Class Level
    Inherits BaseOlapElement
    Implements GarroTix.Utility.Objects.IHasMemberProperties
    Implements IHierarchy
    Implements ILocalization

    ''' <summary>
    ''' Raised by Members before a load whose Cardinality is above the alert limit. Members reads
    ''' the Boolean argument after the event returns, and True makes it return the still-empty
    ''' collection without searching.
    ''' </summary>
    Public Event OnMemberCountAlert As OnMemberCountAlertEventHandler

    Private mvarOlapType As OlapType
    Private mvarDescription As String
    ''' <summary>
    ''' Depth, Cardinality and Number start at -1 to mark values that are not yet known.
    ''' </summary>
    Private mvarDepth As Integer
    Private mvarCardinality As Integer
    Private mvarLevelType As Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum
    ''' <summary>
    ''' This is the project's own LevelTypeEnum, separate from the ADOMD enum in the field above.
    ''' Both start as All.
    ''' </summary>
    Private mvarSubType As LevelTypeEnum
    Private mvarNumber As Integer
    Private mvarIsVisble As Boolean

    Private mvarAttributeHeirarchyName As String
    ''' <summary>
    ''' The owning hierarchy. Dimension, Cube, Database, Server and Client all read through it, so
    ''' it must be set before any of them are used.
    ''' </summary>
    Private mvarHeirarchy As Heirarchy
    ''' <summary>
    ''' Caches the AttributeHeirarchy lookup. Nothing means either not resolved yet or the last
    ''' lookup failed, so the lookup is tried again on the next read.
    ''' </summary>
    Private mvarAttributeHeirarchy As Heirarchy

    Private mvarLevelProperties As LevelProperties
    ''' <summary>
    ''' Cache of loaded members. A Count of 0 is what starts loading in Members and AdomdMembers.
    ''' The Finally blocks in AdomdMembers recreate it if it is ever Nothing.
    ''' </summary>
    Private mvarMembers As Members
    ''' <summary>
    ''' Compared with Cardinality before an unrestricted load. It also becomes the MaxCount of the
    ''' default search condition.
    ''' </summary>
    Private mvarMemberAlertLimit As Integer
    Private mvarDefaultMeasureGroups As CPMeasureGroups
    Private mvarUserMeasureGroups As CPMeasureGroups
    ''' <summary>
    ''' LevelDef returns this directly when it is set and skips the name walk. Every constructor
    ''' leaves it Nothing.
    ''' </summary>
    Private mvarAdomdLevel As Microsoft.AnalysisServices.AdomdClient.Level
    ''' <summary>
    ''' Starts True. Clone copies the source's value, because the copy constructor does not.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Private mvarSearchMDX As String = ""
    Private mvarFilteredMembers As Members
    Private mvarLevelMemberCaches As LevelMemberCaches

    Private Shared mvarUN, mvarPUN As String
    Private mvarSelectedLanguage As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum = 0
    Private mvarCulture As Globalization.CultureInfo

    ''' <summary>
    ''' Primary constructor. It sets the -1 markers and the default alert limit, and creates empty
    ''' collections owned by this level so that the lazy loaders see Count = 0 on first use.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy)

        mvarHeirarchy = MyHeirarchy
        mvarOlapType = OlapType.Level
        mvarDescription = String.Empty
        Caption = String.Empty
        mvarDepth = -1
        mvarCardinality = -1
        mvarLevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All
        mvarSubType = LevelTypeEnum.All
        mvarNumber = -1
        mvarMemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
        mvarAdomdLevel = Nothing
        mvarAttributeHeirarchy = Nothing
        mvarAttributeHeirarchyName = ""
        mvarIsVisble = True

        mvarLevelProperties = New LevelProperties(Me)
        mvarMembers = New Members(Me, Nothing)
        mvarDefaultMeasureGroups = New CPMeasureGroups(Me)
        mvarUserMeasureGroups = New CPMeasureGroups(Me)
        initializeLevels()
    End Sub

    ''' <summary>
    ''' Chains to the primary constructor and then sets the names. initializeLevels runs a second
    ''' time, but it keeps the culture chosen on the first run and only assigns it to the resources
    ''' again.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Heirarchy, ByVal MyName As String, ByVal MyUniqueName As String)
        Me.New(MyHeirarchy)
        mvarName = MyName
        mvarUniqueName = MyUniqueName
        initializeLevels()
    End Sub

    ''' <summary>
    ''' Copy constructor: the parameter is a Level. It copies identity, metadata and the cached
    ''' attribute hierarchy, resets the level type and subtype to All, and starts with fresh empty
    ''' member and property collections, so members are reloaded on demand.
    ''' </summary>
    Public Sub New(ByRef MyHeirarchy As Level)
        mvarHeirarchy = MyHeirarchy.Heirarchy
        mvarOlapType = OlapType.Level
        mvarUniqueName = MyHeirarchy.UniqueName
        mvarName = MyHeirarchy.Name
        mvarCaption = MyHeirarchy.Caption
        mvarDescription = MyHeirarchy.Description
        Caption = MyHeirarchy.Caption
        mvarDepth = MyHeirarchy.Depth
        mvarCardinality = MyHeirarchy.Cardinality
        mvarLevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All
        mvarSubType = LevelTypeEnum.All
        mvarNumber = MyHeirarchy.Number
        mvarMemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
        mvarAttributeHeirarchy = MyHeirarchy.AttributeHeirarchy
        mvarAttributeHeirarchyName = MyHeirarchy.AttributeHeirarchyName
        mvarIsVisble = True
        mvarLevelProperties = New LevelProperties(Me)
        mvarMembers = New Members(Me, Nothing)
        mvarDefaultMeasureGroups = New CPMeasureGroups(Me)
        mvarUserMeasureGroups = New CPMeasureGroups(Me)
        initializeLevels()

    End Sub

    ''' <summary>
    ''' Builds through the copy constructor and then sets the same values again through the
    ''' properties. It also copies IsIncluded, which the copy constructor leaves at True. Loaded
    ''' members are not carried over.
    ''' </summary>
    Public Function Clone(ByRef MyHeirarchy As Level) As Level
        Dim ReturnItem As New Level(MyHeirarchy)
        ReturnItem.OlapType = OlapType.Level
        ReturnItem.UniqueName = MyHeirarchy.UniqueName
        ReturnItem.Name = MyHeirarchy.Name
        ReturnItem.Caption = MyHeirarchy.Caption
        ReturnItem.Description = MyHeirarchy.Description
        ReturnItem.Caption = MyHeirarchy.Caption
        ReturnItem.Depth = MyHeirarchy.Depth
        ReturnItem.Cardinality = MyHeirarchy.Cardinality
        ReturnItem.LevelType = Microsoft.AnalysisServices.AdomdClient.LevelTypeEnum.All
        ReturnItem.SubType = LevelTypeEnum.All
        ReturnItem.Number = MyHeirarchy.Number
        ReturnItem.MemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
        ReturnItem.AttributeHeirarchyName = MyHeirarchy.AttributeHeirarchyName
        ReturnItem.IsVisble = True
        Call initializeLevels()
        ReturnItem.IsIncluded = MyHeirarchy.IsIncluded
        Return ReturnItem
    End Function
    ''' <summary>
    ''' Chooses the culture only while mvarCulture is Nothing, so later calls keep the first choice.
    ''' Each call then assigns that culture to the shared localization resources, which means
    ''' constructing any Level resets their culture.
    ''' </summary>
    Private Sub initializeLevels()
        If mvarCulture Is Nothing Then
            mvarCulture = Globalization.CultureInfo.CurrentCulture
            mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
        End If

        My.Resources.CubePlayerLocalization.Culture = mvarCulture
    End Sub
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property
    Public Property IsVisble() As Boolean
        Get
            Return mvarIsVisble
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVisble = Value
        End Set
    End Property

    ''' <summary>
    ''' This and the next two properties read straight through the owning hierarchy with no caching.
    ''' </summary>
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return Heirarchy.Dimension.UniqueName
        End Get
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return Heirarchy.UniqueName
        End Get
    End Property

    Public ReadOnly Property HierarchyDefaultMember() As String
        Get
            Return Heirarchy.DefaultMember
        End Get
    End Property
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Level
        End Get
    End Property
    ''' <summary>
    ''' Resolves lazily: a cached value wins, an empty name gives Nothing, and otherwise the cube
    ''' looks the hierarchy up by dimension unique name and this name. An exception is turned into
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property AttributeHeirarchy() As Heirarchy
        Get
            If Not mvarAttributeHeirarchy Is Nothing Then
                Return mvarAttributeHeirarchy
            End If
            If AttributeHeirarchyName = "" Then
                Return Nothing
            End If
            Try
                mvarAttributeHeirarchy = Cube.HeirarchyFromName(Dimension.UniqueName, AttributeHeirarchyName)
            Catch ex As Exception
                mvarAttributeHeirarchy = Nothing
            End Try
            Return mvarAttributeHeirarchy
        End Get
    End Property
    Public Property AttributeHeirarchyName() As String
        Get
            ' Turns Nothing into "" and stores it, so AttributeHeirarchy and other callers can
            ' compare against "" safely.
            If mvarAttributeHeirarchyName Is Nothing Then
                mvarAttributeHeirarchyName = ""
            End If
            Return mvarAttributeHeirarchyName
        End Get
        Set(ByVal Value As String)
            mvarAttributeHeirarchyName = Value
        End Set
    End Property

    ''' <summary>
    ''' Unlike LevelDef, this asks the cube on every read, by dimension, hierarchy and level Name,
    ''' and keeps no cache.
    ''' </summary>
    Public ReadOnly Property AdomdLevel() As Microsoft.AnalysisServices.AdomdClient.Level
        Get
            Return Cube.AdomdLevel(Dimension.Name, Heirarchy.Name, Name)
        End Get
    End Property

    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property

    ''' <summary>
    ''' Returns cached members, or fills mvarMembers from the first loader that produces any. Each
    ''' later stage runs only while the cache is still empty.
    ''' </summary>
    Public ReadOnly Property AdomdMembers() As Members
        Get
            Try
                If mvarMembers.Count > 0 Then
                    Return mvarMembers
                End If


                ' On Oracle servers ExtractMembers runs before anything else. If it yields
                ' nothing, the LevelDef copy below is tried as well.
                If ServerType = OlapServerType.ORACLE Then
                    ExtractMembers()
                    If mvarMembers.Count > 0 Then
                        Return mvarMembers
                    End If
                End If

                'first attempt through LevelDefs - Adomd.Level
                If Not LevelDef Is Nothing Then

                    Dim mbs As Microsoft.AnalysisServices.AdomdClient.MemberCollection
                    Dim pos As Microsoft.AnalysisServices.AdomdClient.Member
                    Dim m_Member As Member

                    ' Clears the cache before copying so that members left by an earlier attempt
                    ' cannot mix with the new ones.
                    mvarMembers.Clear()

                    mbs = LevelDef.GetMembers()
                    ' Exit Try jumps to Finally. The Count check after the block then passes
                    ' control to the next loader.
                    If mbs Is Nothing Then
                        Exit Try
                    End If
                    If mbs.Count <= 0 Then
                        Exit Try
                    End If

                    If mvarMembers.Count > 0 Then
                        Return mvarMembers
                    End If

                    For Each pos In mbs
                        ' On Oracle the member is built from the unique name alone. Otherwise it
                        ' wraps the ADOMD member. In both cases name, caption and child count are
                        ' then copied.
                        If ServerType = OlapServerType.ORACLE Then
                            m_Member = New Member(Me)
                            m_Member.UniqueName = pos.UniqueName
                        Else
                            m_Member = New Member(Me, pos)
                        End If
                        m_Member.OlapType = OlapType.Member
                        m_Member.Name = pos.Name
                        m_Member.UniqueName = pos.UniqueName
                        m_Member.MemberCaption = pos.Caption
                        m_Member.MemberChildrenCardinality = pos.ChildCount
                        ' Uses an exact, case-sensitive comparison with the hierarchy's default
                        ' member. For example, "[Product].[All]" matches only when DefaultMember
                        ' is exactly that text.
                        If m_Member.UniqueName.Equals(Heirarchy.DefaultMember) Then
                            m_Member.MemberDefault = True
                        Else
                            m_Member.MemberDefault = False
                        End If

                        Try
                        Catch ex As Exception
                        End Try
                        mvarMembers.Add(m_Member)
                    Next


                End If

            Catch ex As Exception

                ' If loading from LevelDef fails, the members copied so far are dropped and the
                ' metadata is refreshed, but only on an open connection, so that the later
                ' loaders read the refreshed schema. Exit Try inside Catch still runs the
                ' Finally block.
                mvarMembers.Clear()
                Dim MyOlapConnection As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                MyOlapConnection = Cube.GetOlapConnection()
                If MyOlapConnection Is Nothing Then
                    Exit Try
                Else
                    If Not MyOlapConnection.State = System.Data.ConnectionState.Open Then
                        Exit Try
                    End If
                    MyOlapConnection.RefreshMetadata()
                End If
            Finally
                ' Guarantees mvarMembers is not Nothing for the Count checks that follow.
                If mvarMembers Is Nothing Then
                    mvarMembers = New Members(Me, Nothing)
                End If
            End Try
            ' Each stage is gated like this: the first non-empty result is returned and no later
            ' loader runs.
            If mvarMembers.Count > 0 Then Return mvarMembers
            Try
                ' Second stage. ExtractAdomdMembers is tried first, and the manual copy below runs
                ' only if it leaves the cache empty.
                If Not AdomdLevel Is Nothing Then
                    ExtractAdomdMembers()
                    If mvarMembers.Count > 0 Then Return mvarMembers

                    Dim mbs As Microsoft.AnalysisServices.AdomdClient.MemberCollection
                    Dim ixn, ixp As Integer
                    Dim pos As Microsoft.AnalysisServices.AdomdClient.Member
                    Dim lp As Microsoft.AnalysisServices.AdomdClient.Property
                    Dim m_Member As Member
                    Dim tmpName As String
                    Dim pn As String
                    mvarMembers.Clear()

                    mbs = AdomdLevel.GetMembers

                    If mbs Is Nothing Then
                        Exit Try
                    End If
                    If mbs.Count <= 0 Then
                        Exit Try
                    End If


                    For Each pos In mbs
                        If ServerType = OlapServerType.ORACLE Then
                            m_Member = New Member(Me)
                            m_Member.UniqueName = pos.UniqueName
                        Else
                            m_Member = New Member(Me, pos)
                        End If
                        m_Member.OlapType = OlapType.Member
                        m_Member.Name = pos.Name
                        m_Member.UniqueName = pos.UniqueName
                        m_Member.MemberCaption = pos.Caption
                        m_Member.MemberChildrenCardinality = pos.ChildCount
                        If m_Member.UniqueName.Equals(Heirarchy.DefaultMember) Then
                            m_Member.MemberDefault = True
                        Else
                            m_Member.MemberDefault = False
                        End If
                        ' Loads every property value, so the positional reads and the name loop
                        ' below can see them.
                        pos.FetchAllProperties()

                        Try

                            ' Properties at positions 18 to 21 become the expression, key,
                            ' placeholder flag and data flag. DBNull leaves the member's value
                            ' unchanged. Any exception here, for example from a shorter property
                            ' list, is swallowed and the member is still added.
                            If Not IsDBNull(pos.Properties(18).Value) Then
                                ' The expression passes through OptimizeMdxCommand and has CR/LF
                                ' pairs removed. A Nothing result is turned into "" on the next
                                ' line.
                                m_Member.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(pos.Properties(18).Value)), ControlChars.CrLf, "")
                            End If
                            If m_Member.MemberExpression Is Nothing Then m_Member.MemberExpression = ""
                            If Not IsDBNull(pos.Properties(19).Value) Then
                                m_Member.MemberKey = CStr(pos.Properties(19).Value)
                            End If
                            If Not IsDBNull(pos.Properties(20).Value) Then
                                m_Member.MemberIsPlaceholder = CBool(pos.Properties(20).Value)
                            End If
                            If Not IsDBNull(pos.Properties(21).Value) Then
                                m_Member.MemberIsData = CBool(pos.Properties(21).Value)
                            End If
                        Catch ex As Exception

                        End Try


                        Dim mp As MemberProperty
                        Dim mpname As String
                        ' For each level property, builds a MemberProperty whose unique name is
                        ' the level's unique name followed by ".[name]". It then fills the
                        ' MemberProperty from any ADOMD property with exactly that name.
                        If LevelProperties.Count > 0 Then
                            For ixn = 0 To LevelProperties.Count - 1
                                mp = New MemberProperty(m_Member)
                                mpname = ""
                                mpname &= UniqueName & "." '[Measures].[Dimension]
                                mpname &= "[" & LevelProperties(ixn).Name & "]"
                                mp.UniqueName = mpname
                                If Not pos.Properties Is Nothing Then
                                    If pos.Properties.Count > 0 Then
                                        For Each lp In pos.Properties
                                            If lp.Name.Equals(LevelProperties(ixn).Name) Then
                                                Try
                                                    tmpName = lp.Name
                                                    ' Keeps only the text after the last "].[" and
                                                    ' strips the brackets. For example,
                                                    ' "[Product].[Color]" finds "].[" at 9, Mid from 12
                                                    ' gives "Color]", and removing "]" leaves "Color".
                                                    ' "[Color]" has no separator and also ends as
                                                    ' "Color".
                                                    ixp = InStrRev(tmpName, "].[")
                                                    If ixp > 0 Then
                                                        pn = Mid(tmpName, ixp + Len("].["))
                                                    Else
                                                        pn = Replace(tmpName, "[", "")
                                                    End If
                                                    pn = Replace(pn, "]", "")
                                                    mp.Name = pn
                                                    mp.Value = lp.Value
                                                    m_Member.AddCustomMemberProperty(mp)

                                                Catch ex As Exception

                                                End Try
                                            End If
                                        Next
                                    End If
                                End If

                            Next

                        End If
                        mvarMembers.Add(m_Member)
                    Next

                End If
            Catch ex As Exception
                ' A failure partway through the copy drops the members added before it, so the
                ' next loader runs instead of a partial list being kept.
                mvarMembers.Clear()
            Finally
                ' Same guard as above, so the checks that follow never see Nothing.
                If mvarMembers Is Nothing Then
                    mvarMembers = New Members(Me, Nothing)
                End If
            End Try
            ' Third stage: ExtractMembers with no arguments. Any failure is ignored and the next
            ' stage is tried.
            If mvarMembers.Count > 0 Then Return mvarMembers
            Try
                Call ExtractMembers()
            Catch ex As Exception
            Finally
                If mvarMembers Is Nothing Then
                    mvarMembers = New Members(Me, Nothing)
                End If
            End Try
            If mvarMembers.Count > 0 Then Return mvarMembers
            ' Fourth stage. It runs only when the cube gives an open connection: metadata is
            ' refreshed first and then members are extracted through that connection. A missing or
            ' closed connection skips it.
            Try
                Dim myCn As Microsoft.AnalysisServices.AdomdClient.AdomdConnection
                myCn = Cube.GetOlapConnection()
                If myCn Is Nothing Then
                    Exit Try
                ElseIf Not myCn.State = System.Data.ConnectionState.Open Then
                    Exit Try
                Else
                    myCn.RefreshMetadata()
                End If
                Call ExtractMembers(myCn)
            Catch ex As Exception
            Finally
                If mvarMembers Is Nothing Then
                    mvarMembers = New Members(Me, Nothing)
                End If
            End Try
            If mvarMembers.Count > 0 Then Return mvarMembers
            ' Last stage: reads Members, which may raise the alert and run FindMembers. Its return
            ' value is discarded here, so only what ends up in mvarMembers is returned.
            Try
                Dim Mymembers As Members = Members
            Catch ex As Exception
            Finally
                If mvarMembers Is Nothing Then
                    mvarMembers = New Members(Me, Nothing)
                End If
            End Try
            Return mvarMembers
        End Get
    End Property

    ''' <summary>
    ''' Returns the cache when it is non-empty. Otherwise it searches with one unlimited condition
    ''' capped at the alert limit. For example, with a limit of 1000, Cardinality 5000 raises the
    ''' alert first. Cardinality -1, still unknown, raises nothing and the search runs with a cap of
    ''' 1000.
    ''' </summary>
    Public ReadOnly Property Members() As Members
        Get
            Dim m As Members = mvarMembers
            Dim l As Integer
            Dim sc As LevelSearchCondition
            Dim scs As LevelSearchConditions
            Dim ReturnFalseOnCancel As Boolean

            If mvarMembers.Count = 0 Then
                l = Cardinality
                scs = New LevelSearchConditions
                sc = New LevelSearchCondition(Me, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Unlimited, "")
                sc.MaxCount = mvarMemberAlertLimit
                scs.Add(sc)
                If l > mvarMemberAlertLimit Then
                    RaiseEvent OnMemberCountAlert(l, scs, ReturnFalseOnCancel)
                    If ReturnFalseOnCancel Then
                        Return mvarMembers
                    End If
                End If
                ' The search result is returned as it is. Whether it also fills mvarMembers
                ' depends on FindMembers.
                m = FindMembers(scs)
            End If
            Return m
        End Get
    End Property

    ''' <summary>
    ''' FirstLevel and LastLevel fall back to this level when the hierarchy has no levels.
    ''' </summary>
    Public ReadOnly Property FirstLevel() As Level
        Get
            If Heirarchy.Levels.Count = 0 Then
                Return Me
            End If
            Return Heirarchy.Levels(0)
        End Get
    End Property

    ''' <summary>
    ''' Finds this level by reference. It returns Nothing for the first level, and for an instance
    ''' that is not in the hierarchy's Levels, such as a copy made by Clone.
    ''' </summary>
    Public ReadOnly Property PreviousLevel() As Level
        Get
            Dim i As Integer
            If Heirarchy.Levels.Count = 0 Then
                Return Me
            End If
            For i = 0 To Heirarchy.Levels.Count - 1
                If Heirarchy.Levels(i) Is Me Then
                    If i > 0 Then
                        Return Heirarchy.Levels(i - 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Mirror of PreviousLevel: it returns Nothing for the last level or for an instance not found
    ''' by reference.
    ''' </summary>
    Public ReadOnly Property NextLevel() As Level
        Get
            Dim i As Integer
            If Heirarchy.Levels.Count = 0 Then
                Return Me
            End If
            For i = 0 To Heirarchy.Levels.Count - 1
                If Heirarchy.Levels(i) Is Me Then
                    If i < Heirarchy.Levels.Count - 1 Then
                        Return Heirarchy.Levels(i + 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LastLevel() As Level
        Get
            If Heirarchy.Levels.Count = 0 Then
                Return Me
            End If
            Return Heirarchy.Levels(Heirarchy.Levels.Count - 1)
        End Get
    End Property

    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return mvarHeirarchy
        End Get
    End Property


    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarHeirarchy.Dimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarHeirarchy.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarHeirarchy.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarHeirarchy.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarHeirarchy.Client
        End Get
    End Property
    Public Property OlapType() As OlapType
        Get
            Return mvarOlapType
        End Get
        Set(ByVal Value As OlapType)
            mvarOlapType = Value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property Depth() As Integer
        Get
            Return mvarDepth
        End Get
        Set(ByVal Value As Integer)
            mvarDepth = Value
        End Set
    End Property

    ''' <summary>
    ''' With a LevelDef, uses its MemberCount, unless that equals the server's large-level
    ''' threshold; then it loads Members and counts them, which may raise the alert. Without a
    ''' LevelDef it returns Cardinality, which can be -1.
    ''' </summary>
    Public ReadOnly Property MemberCount() As Long
        Get
            Dim l As Long

            If Not LevelDef Is Nothing Then
                l = LevelDef.MemberCount
                If l = Server.LargeLevelTreshold Then
                    l = Members.Count
                End If
            Else
                Return Cardinality
            End If
            Return l
        End Get
    End Property

    Public Property Cardinality() As Integer
        Get
            Return mvarCardinality
        End Get
        Set(ByVal Value As Integer)
            mvarCardinality = Value
        End Set
    End Property

    Public ReadOnly Property AdomdDimension() As Microsoft.AnalysisServices.AdomdClient.Dimension
        Get
            Return Dimension.AdomdDimension
        End Get
    End Property

    ''' <summary>
    ''' Walks the active connection's cubes by cube, dimension, hierarchy and level names, returning
    ''' Nothing at the first missing or empty step. The result is not stored, so each read repeats
    ''' the walk unless mvarAdomdLevel is set.
    ''' </summary>
    Public ReadOnly Property LevelDef() As Microsoft.AnalysisServices.AdomdClient.Level
        Get

            Dim myCube As Microsoft.AnalysisServices.AdomdClient.CubeDef
            Dim myDim As Microsoft.AnalysisServices.AdomdClient.Dimension
            Dim myHirerarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy
            Dim myLevel As Microsoft.AnalysisServices.AdomdClient.Level

            If Not mvarAdomdLevel Is Nothing Then
                Return mvarAdomdLevel
            End If

            If Database.ActiveConnection Is Nothing Then
                Return Nothing
            End If

            myCube = Database.ActiveConnection.Cubes(Cube.Name)
            If myCube Is Nothing Then
                Return Nothing
            End If
            If myCube.Dimensions Is Nothing Then
                Return Nothing
            End If
            If myCube.Dimensions.Count <= 0 Then
                Return Nothing
            End If
            myDim = myCube.Dimensions.Item(Dimension.Name)
            If myDim Is Nothing Then
                Return Nothing
            End If

            If myDim.Hierarchies Is Nothing Then
                Return Nothing
            End If
            If myDim.Hierarchies.Count <= 0 Then
                Return Nothing
            End If
            myHirerarchy = myDim.Hierarchies.Item(Heirarchy.Name)
            If myHirerarchy Is Nothing Then
                Return Nothing
            End If
            If myHirerarchy.Levels Is Nothing Then
                Return Nothing
            End If
            If myHirerarchy.Levels.Count <= 0 Then
                Return Nothing
            End If
            myLevel = myHirerarchy.Levels.Item(Name)
            If myLevel Is Nothing Then
                Return Nothing
            End If
            Return myLevel
        End Get
    End Property


    Public Property SubType() As LevelTypeEnum
        Get
            Return mvarSubType
        End Get
        Set(ByVal Value As LevelTypeEnum)
            mvarSubType = Value
        End Set
    End Property

    Public Property Number() As Integer
        Get
            Return mvarNumber
        End Get
        Set(ByVal Value As Integer)
            mvarNumber = Value
        End Set
    End Property

    ''' <summary>
    ''' Fills the shared property collection on first access. If extraction yields nothing, it is
    ''' tried again on every read.
    ''' </summary>
    Public ReadOnly Property LevelProperties() As LevelProperties
        Get
            If mvarLevelProperties.Count = 0 Then
                ExtractMemberProperties()
            End If
            Return mvarLevelProperties
        End Get
    End Property

    ''' <summary>
    ''' Uses the same collection as LevelProperties but a different extraction. Whichever runs first
    ''' fills it, and the other property then returns those entries unchanged.
    ''' </summary>
    Public ReadOnly Property LevelProperties_from_mycube() As LevelProperties
        Get
            If mvarLevelProperties.Count = 0 Then
                ExtractMemberProperties_from_mycube()
            End If
            Return mvarLevelProperties
        End Get
    End Property

    Public Property MemberAlertLimit() As Integer
        Get
            Return mvarMemberAlertLimit
        End Get
        Set(ByVal Value As Integer)
            ' Negative values fall back to the default. Zero is kept, so any level with
            ' Cardinality above 0 then raises the alert.
            If Value >= 0 Then
                mvarMemberAlertLimit = Value
            Else
                mvarMemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
            End If
        End Set
    End Property

    ''' <summary>
    ''' This and the next two flags are taken directly from the owning hierarchy.
    ''' </summary>
    Public ReadOnly Property IsMeasureLevel() As Boolean
        Get
            Return Heirarchy.IsMeasureHierarchy
        End Get
    End Property

    Public ReadOnly Property IsTimeLevel() As Boolean
        Get
            Return Heirarchy.IsTimeHierarchy
        End Get
    End Property

    Public ReadOnly Property IsTrueHierarchy() As Boolean
        Get
            Return Heirarchy.IsTrueHierarchy
        End Get
    End Property

End Class
