' Member represents one OLAP member on a Level and lazily loads its child members, member
' properties and tooltip texts over ADOMD.NET. AdomdChildren tries several sources in turn: a
' MEMBERS schema-rowset query for Oracle servers, the ADOMD member definition (an MDX cell set
' first when the next level has properties), the same schema rowset on the database connection,
' then on a refreshed cube connection, and finally the search-based Children property. Each loader
' appends into the shared mvarChildren collection, so a non-empty collection serves as the cache
' and the next call returns it as is. Property collections and tooltips are cached in fields the
' same way and rebuilt only when empty. Every context lookup (cube, server, hierarchy, dimension)
' goes through the Level given to the constructor.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Strings.GuidHelper

''' <summary>
''' A member is bound to the Level passed to its constructor. Heirarchy, Dimension, Cube, Database,
''' Server and Client all read through that level, so it must be non-null for nearly every member
''' below to work. Children built by the loaders get the level resolved from the ADOMD member's
''' LevelName, or ParentLevel.NextLevel for schema-rowset rows.
''' </summary>
Public Class Member
    Inherits BaseMember
    Implements IHierarchy
    Implements ILocalization
#Region "Private Variables"

    ''' <summary>
    ''' Cache of child members. The constructor creates it empty, and every Extract* loader appends
    ''' to it. Callers treat Count &gt; 0 as "already loaded", so a load that yields nothing is
    ''' attempted again on the next read.
    ''' </summary>
    Private mvarChildren As Members
    ''' <summary>
    ''' Every property of this member, filled on demand by MemberProperties through
    ''' MemberSearch.GetAllMemberProperties or appended through AddMemberProperty.
    ''' </summary>
    Private mvarMemberProperties As MemberProperties
    ''' <summary>
    ''' Custom properties: the user-defined subset of mvarMemberProperties, or the entries that
    ''' loaders push into a freshly built child member through AddCustomMemberProperty. LongTooltip
    ''' lists these entries.
    ''' </summary>
    Private mvarCustomMemberProperties As MemberProperties
    ''' <summary>
    ''' Child-count threshold used by Children: above it, OnMemberCountAlert is raised before any
    ''' search runs, and the value also becomes the MaxCount of the default search condition.
    ''' </summary>
    Private mvarMemberAlertLimit As Integer
    ''' <summary>
    ''' Set only by the two-argument constructor, from the LevelDef of the level passed in.
    ''' </summary>
    Private mvarLevelDef As Microsoft.AnalysisServices.AdomdClient.Level
    ''' <summary>
    ''' ADOMD definition of this member, or Nothing when the one-argument constructor was used. It
    ''' is exposed through MemberDef, which also requires the level to have a LevelDef.
    ''' </summary>
    Private mvarMemberDef As Microsoft.AnalysisServices.AdomdClient.Member
    ''' <summary>
    ''' Public backing field of MyParent; it can be written directly as well as through the
    ''' property.
    ''' </summary>
    Public MembersParent As Member
    Public TimeMemberOrigin As TimeMember = Nothing
    Public CPMemberOrigin As CPMember = Nothing
    Private mvardescription As String = ""
    Private mvarIncluded As Boolean = True
    ''' <summary>
    ''' Starts at Default. The SelectedLanguage setter rebuilds mvarCulture only when the value
    ''' actually changes.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.Default
    Private mvarCulture As System.Globalization.CultureInfo
    ''' <summary>
    ''' MDX text recorded by GetChildrenByFilter for the last First/Last or fallback search. Nothing
    ''' else resets it.
    ''' </summary>
    Private mvarSearchMDX As String = ""
#End Region
#Region "Constructor"
    ''' <summary>
    ''' The base constructor receives the level, and mvarLevel is then set explicitly. The child
    ''' collection is created on this member's own level with Me as its owner, so it exists from the
    ''' start and later loaders only append to it.
    ''' </summary>
    Public Sub New(ByRef MyLevel As Level)
        MyBase.New(MyLevel)
        mvarLevel = MyLevel
        mvarMemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
        mvarChildren = New Members(Level, Me)
        mvarMemberProperties = New MemberProperties(Me)
        mvarCustomMemberProperties = New MemberProperties(Me)
    End Sub
    ''' <summary>
    ''' Chains to the one-argument constructor so all collections exist, then keeps the ADOMD
    ''' definitions. Only members built this way can take the ADOMD paths in AdomdChildren, because
    ''' MemberDef is Nothing otherwise.
    ''' </summary>
    Public Sub New(ByRef MyLevel As Level, ByRef MemberDef As Microsoft.AnalysisServices.AdomdClient.Member)
        Me.New(MyLevel)
        mvarLevelDef = MyLevel.LevelDef
        mvarMemberDef = MemberDef
    End Sub
#End Region
#Region "Public Properties"
    ''' <summary>
    ''' Default True. Clone copies this flag; the shown code does not read it anywhere else.
    ''' </summary>
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property

    Property MyTimeMember() As TimeMember
        Get
            Return TimeMemberOrigin
        End Get
        Set(ByVal value As TimeMember)

            TimeMemberOrigin = value

        End Set
    End Property

    Property Description() As String
        Get
            Return mvardescription
        End Get
        Set(ByVal value As String)
            mvardescription = value
        End Set
    End Property

    Property MyCPMember() As CPMember
        Get
            Return CPMemberOrigin
        End Get
        Set(ByVal value As CPMember)

            CPMemberOrigin = value

        End Set
    End Property

    Public Property MyParent() As Member
        Get
            Return MembersParent
        End Get
        Set(ByVal Value As Member)
            MembersParent = Value
        End Set
    End Property
    Public Overrides ReadOnly Property ObjectType() As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.Member
        End Get
    End Property
    ''' <summary>
    ''' Read from the server reached through the level. Several loaders compare it with
    ''' OlapServerType.ORACLE to choose the Oracle branch.
    ''' </summary>
    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property
#End Region
#Region "Public Methods"
    ''' <summary>
    ''' Builds the copy on InputLCM's level through the one-argument constructor, so the copy has no
    ''' ADOMD MemberDef and empty child and property collections. Only the scalar fields listed
    ''' below are transferred. The instance the method is called on plays no part in the result.
    ''' </summary>
    Function Clone(ByVal InputLCM As Member) As Member
        Dim lmc As Member
        lmc = New Member(InputLCM.Level)
        lmc.Name = InputLCM.Name
        lmc.Caption = InputLCM.Caption
        lmc.MemberCaption = InputLCM.MemberCaption
        lmc.MemberChildrenCardinality = InputLCM.MemberChildrenCardinality
        lmc.DisplayFolder = InputLCM.DisplayFolder
        lmc.OlapType = InputLCM.OlapType
        lmc.DisplayType = InputLCM.DisplayType
        lmc.UniqueName = InputLCM.UniqueName
        lmc.IsIncluded = InputLCM.IsIncluded

        Return lmc

    End Function
    ''' <summary>
    ''' Loads children for Essbase servers through a cell set that has an empty column axis and this
    ''' member's children on the row axis. With UniqueName "[Market].[East]" and cube "Sample", the
    ''' text before OptimizeMdxCommand is "SELECT|{}|ON AXIS(0),|{|[Market].[East].CHILDREN|}|ON
    ''' AXIS(1)|FROM|[Sample]". Results go straight into mvarChildren.
    ''' </summary>
    Private Sub ExtractAdomdChildrenbyCellSet_Essbase()
        Dim lMdxCommand As String = ""
        Dim lHlpStr As String = "[Measures].[" & GetGUID(False, True) & "]" & "|"

        lMdxCommand = lMdxCommand & "SELECT" & "|"
        lMdxCommand = lMdxCommand & "{}" & "|"
        lMdxCommand = lMdxCommand & "ON AXIS(0)," & "|"
        lMdxCommand = lMdxCommand & "{" & "|"
        lMdxCommand = lMdxCommand & UniqueName & ".CHILDREN" & "|"
        lMdxCommand = lMdxCommand & "}" & "|"

        Dim lCalculatedProperties As String
        lCalculatedProperties = ""

        lMdxCommand = lMdxCommand & "ON AXIS(1)" & "|"
        lMdxCommand = lMdxCommand & "FROM" & "|"
        lMdxCommand = lMdxCommand & "[" & Cube.Name & "]"
        ' The pieces are joined with "|" separators and the whole text is handed to
        ' CommonRoutines.OptimizeMdxCommand before it is executed.
        lMdxCommand = CommonRoutines.OptimizeMdxCommand(lMdxCommand)
        Dim lCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim lErrorInfo As VirtualErrorInfoBase
        Dim lMember As Member
        Dim lAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim lMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Dim lCustomMemberProperty As MemberProperty
        Dim lPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Try

            lErrorInfo = Nothing
            ' When the cube returns no cell set, nothing is added and the method ends quietly. The
            ' caller then sees an empty collection.
            lCellSet = Cube.ExecuteCellSet(lMdxCommand, lErrorInfo)

            If lCellSet IsNot Nothing Then
                If lCellSet IsNot Nothing AndAlso lCellSet.Axes(1) IsNot Nothing AndAlso lCellSet.Axes(1).Positions.Count > 0 Then

                    ' Each position on the row axis carries the member or members of that row.
                    ' Every member found there becomes a child of this member.
                    For Each lPosition In lCellSet.Axes(1).Positions


                        If lPosition.Members.Count > 0 Then
                            For Each lAdomdMember In lPosition.Members
                                'we have to reload the members here, to avoid possible cyclic-reference problem
                                lMember = New Member(Cube.LevelFromUniqueName(lAdomdMember.LevelName), lAdomdMember)
                                ' Each child gets its level from the cube by the ADOMD member's
                                ' LevelName rather than from ParentLevel. Its MemberDef is the
                                ' ADOMD member itself, so the child can load its own children
                                ' through ADOMD later.
                                lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                                lMember.Name = lAdomdMember.Name
                                lMember.UniqueName = lAdomdMember.UniqueName
                                lMember.MemberCaption = lAdomdMember.Caption
                                lMember.MemberChildrenCardinality = lAdomdMember.ChildCount


                                ' Only an exact, case-sensitive match with the hierarchy's
                                ' DefaultMember sets the default flag. For example,
                                ' "[Market].[East]" does not match "[MARKET].[East]".
                                If lMember.UniqueName.Equals(Heirarchy.DefaultMember) Then
                                    lMember.MemberDefault = True
                                Else
                                    lMember.MemberDefault = False
                                End If
                                ' Properties are copied only when the ADOMD member has some and
                                ' this member is not exactly "[Measures].[MeasuresLevel]". The
                                ' comparison here is case-sensitive, while the non-Essbase
                                ' cell-set loader compares in upper case.
                                If lAdomdMember.MemberProperties IsNot Nothing AndAlso lAdomdMember.MemberProperties.Count > 0 AndAlso Not UniqueName = "[Measures].[MeasuresLevel]" Then
                                    For Each lMemberProperty In lAdomdMember.MemberProperties
                                        ' A property is kept only when the next level knows its
                                        ' unique name. Each kept property becomes a new
                                        ' MemberProperty owned by the child, with its value copied
                                        ' only when that value is non-null.
                                        If ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso ParentLevel.NextLevel.LevelProperties.ItemByUniqueName(lMemberProperty.UniqueName) IsNot Nothing Then


                                            lCustomMemberProperty = New MemberProperty(lMember)
                                            lCustomMemberProperty.Name = lMemberProperty.Name
                                            lCustomMemberProperty.UniqueName = lMemberProperty.UniqueName
                                            If lMemberProperty.Value IsNot Nothing Then
                                                lCustomMemberProperty.Value = lMemberProperty.Value
                                            End If
                                            lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                        End If
                                    Next
                                End If

                                mvarChildren.Add(lMember)

                            Next
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' Any exception during execution or copying empties the collection, so a load that
            ' fails part way leaves no partial child list behind.
            mvarChildren.Clear()
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Essbase variant of ExtractAdomdChildren. It returns at once when children are already
    ''' cached. When the next level has properties it first tries the property-aware cell-set
    ''' loader, then ADOMD GetChildren with the property list. When the next level has no properties
    ''' it uses the Essbase cell-set query instead. Every exception is swallowed, so the caller must
    ''' check Count afterwards.
    ''' </summary>
    Private Sub ExtractAdomdChildren_Essbase()
        If mvarChildren Is Nothing Then
            mvarChildren = New Members(Me.Level, Me)
        End If
        If mvarChildren.Count > 0 Then
            Exit Sub
        End If
        Dim lmc As MemberCollection
        Dim lMember As Member
        Dim lMemberList As String
        Dim lLevel As Microsoft.AnalysisServices.AdomdClient.Member
        Dim lCustomMemberProperty As MemberProperty
        Dim lStringMeasureValue As String
        Dim lFilers() As Microsoft.AnalysisServices.AdomdClient.MemberFilter
        Dim lDimensionProperties() As String
        Dim lMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Try
            ' ParentLevel.NextLevel is the level the children live on. Its LevelProperties decide
            ' whether the property-aware paths are used.
            If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                ExtractAdomdChildrenbyCellSet()
                If mvarChildren.Count > 0 Then
                    Exit Sub
                End If
            End If
            If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                ' Each requested property name is this member's unique name plus the bracketed
                ' property name. For "[Market].[East]" and a property "Population" the entry is
                ' "[Market].[East].[Population]".
                ReDim lDimensionProperties(ParentLevel.NextLevel.LevelProperties.Count - 1)

                For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                    lDimensionProperties(PropertyIndex) = ""
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & UniqueName & "."
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "["
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "]"
                Next
                ReDim lFilers(0)
                lFilers(0) = New Microsoft.AnalysisServices.AdomdClient.MemberFilter("UniqueName", "[")
                lFilers(0).FilterType = Microsoft.AnalysisServices.AdomdClient.MemberFilterType.EndsWith
                ' The call requests children from index 0 up to the next level's cardinality,
                ' together with the property list and a single UniqueName filter of type EndsWith
                ' on "[".
                lmc = MemberDef.GetChildren(0, ParentLevel.NextLevel.Cardinality, lDimensionProperties, lFilers)

            Else
                ' This branch fills mvarChildren itself and leaves lmc unassigned. The Nothing
                ' check below then ends the method with whatever the cell-set query added.
                ExtractAdomdChildrenbyCellSet_Essbase()

            End If

            If lmc Is Nothing Then
                Exit Sub
            End If
            If lmc.Count <= 0 Then
                Exit Sub
            End If

            ' Each ADOMD child becomes a Member whose level is looked up from the cube by
            ' LevelName. Its MemberDef is that ADOMD child.
            For Each lLevel In lmc
                lMember = New Member(Cube.LevelFromUniqueName(lLevel.LevelName), lLevel)
                lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                lMember.Name = lLevel.Name
                lMember.UniqueName = lLevel.UniqueName
                lMember.MemberCaption = lLevel.Caption
                lMember.MemberChildrenCardinality = lLevel.ChildCount


                If lMember.UniqueName = Heirarchy.DefaultMember Then
                    lMember.MemberDefault = True
                Else
                    lMember.MemberDefault = False
                End If
                ' For every next-level property, the expected unique name is built the same way as
                ' the request list above. The child's returned properties are then scanned for an
                ' exact unique-name match.
                If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 Then

                    For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                        lCustomMemberProperty = New MemberProperty(lMember)
                        lMemberList = ""
                        lMemberList = lMemberList & UniqueName & "."
                        lMemberList = lMemberList & "["
                        lMemberList = lMemberList & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                        lMemberList = lMemberList & "]"
                        lCustomMemberProperty.UniqueName = lMemberList
                        If lLevel.MemberProperties IsNot Nothing Then
                            If lLevel.MemberProperties.Count > 0 Then
                                For Each lMemberProperty In lLevel.MemberProperties
                                    If lMemberProperty.UniqueName.Equals(lMemberList) Then
                                        Try
                                            Dim lPositionInMemberName As Integer

                                            ' Short property name: the text after the last "].["
                                            ' if there is one, otherwise the name with "["
                                            ' removed, and in both cases with "]" removed
                                            ' afterwards. For example,
                                            ' "[Market].[East].[Population]" gives "Population]"
                                            ' and then "Population", and "[Population]" also gives
                                            ' "Population".
                                            lPositionInMemberName = InStrRev(lMemberProperty.Name, "].[")
                                            If lPositionInMemberName > 0 Then
                                                lStringMeasureValue = Mid(lMemberProperty.Name, lPositionInMemberName + Len("].["))
                                            Else
                                                lStringMeasureValue = Replace(lMemberProperty.Name, "[", "")
                                            End If
                                            lStringMeasureValue = Replace(lStringMeasureValue, "]", "")
                                            lCustomMemberProperty.Name = lStringMeasureValue
                                            lCustomMemberProperty.Value = lMemberProperty.Value
                                            lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                        Catch ex As Exception
                                        End Try
                                    End If
                                Next
                            End If
                        End If

                    Next
                End If


                mvarChildren.Add(lMember)
            Next
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Returns this member's children, loading them on first use through a chain of sources and
    ''' stopping at the first one that yields members. The chain is: the Oracle schema rowset, the
    ''' cache, the ADOMD definition, the schema rowset on the database connection, the schema rowset
    ''' after a metadata refresh, and finally Children. Every step swallows its own exceptions. The
    ''' collection returned is mvarChildren itself, so callers share the cache.
    ''' </summary>
    Public ReadOnly Property AdomdChildren() As Members
        Get
            Dim lTrueChildrenCount As Integer
            Dim lForceCubeSearch As Integer


            ' Oracle servers try the MEMBERS schema rowset first. A failure or an empty result
            ' falls through to the general path below.
            If ServerType = OlapServerType.ORACLE Then
                Try
                    Call ExtractChildren()
                    If mvarChildren.Count > 0 Then
                        Return mvarChildren
                    End If
                Catch ex As Exception
                End Try
            End If

            Dim lHlpStr As String
            Try
                Dim lChildCount As Long = 0
                ' Reading the level's member count serves as a probe. If it throws (for example
                ' when AdomdLevel is Nothing), the cache check in the same block is skipped, but
                ' the method still goes on to the ADOMD path.
                lChildCount = AdomdLevel.MemberCount
                If mvarChildren Is Nothing Then
                    mvarChildren = New Members(Me.Level, Me)
                End If
                If mvarChildren.Count > 0 Then
                    Return mvarChildren
                End If
            Catch e As Exception
                lForceCubeSearch = 1
            End Try

            Try
                ' The ADOMD path needs MemberDef, which is available only when the member was
                ' built with an ADOMD definition and its level has a LevelDef.
                If Not MemberDef Is Nothing Then
                    If Me.Server.IsEssbase Then
                        Call ExtractAdomdChildren_Essbase()
                    Else
                        Call ExtractAdomdChildren()
                    End If

                    If mvarChildren.Count > 0 Then
                        Return mvarChildren
                    Else
                        ' When the specialised loaders found nothing, the collection is cleared
                        ' and ADOMD GetChildren is called with no paging, property list or filter.
                        mvarChildren.Clear()
                        Dim lmc As Microsoft.AnalysisServices.AdomdClient.MemberCollection
                        Dim lMember As Member
                        Dim lLevel As Microsoft.AnalysisServices.AdomdClient.Member
                        lmc = MemberDef.GetChildren()
                        If lmc Is Nothing Then
                            ' Exit Try jumps to the Finally block. Execution then continues with
                            ' the schema-rowset fallbacks after it.
                            Exit Try
                        End If
                        If lmc.Count <= 0 Then
                            Exit Try
                        End If

                        For Each lLevel In lmc
                            ' Oracle children are built without an ADOMD definition and carry only
                            ' the unique name from the ADOMD member. Other servers keep the ADOMD
                            ' member as MemberDef.
                            If ServerType = OlapServerType.ORACLE Then
                                lMember = New Member(Cube.LevelFromUniqueName(lLevel.LevelName))
                                lMember.UniqueName = lLevel.UniqueName
                            Else
                                lMember = New Member(Cube.LevelFromUniqueName(lLevel.LevelName), lLevel)
                            End If
                            lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                            lMember.Name = lLevel.Name
                            lMember.UniqueName = lLevel.UniqueName
                            lMember.MemberCaption = lLevel.Caption
                            lMember.MemberChildrenCardinality = lLevel.ChildCount


                            If lMember.UniqueName.Equals(Heirarchy.DefaultMember) Then
                                lMember.MemberDefault = True
                            Else
                                lMember.MemberDefault = False
                            End If
                            Try
                                ' FetchAllProperties loads the full property set so that the
                                ' values at positions 18 to 21 can be copied into the expression,
                                ' key, placeholder flag and data flag. Any failure in this block
                                ' is swallowed and leaves those fields at their defaults. The ""
                                ' default for the expression is applied only when the fetch itself
                                ' succeeds.
                                lLevel.FetchAllProperties()

                                If Not IsDBNull(lLevel.Properties.Item(18).Value) Then
                                    ' The expression text goes through OptimizeMdxCommand, and
                                    ' CR/LF pairs are then removed so the stored expression sits
                                    ' on one line.
                                    lMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(lLevel.Properties.Item(18).Value)), vbCrLf, "")
                                End If
                                If lMember.MemberExpression Is Nothing Then
                                    lMember.MemberExpression = ""
                                End If
                                If Not IsDBNull(lLevel.Properties.Item(19).Value) Then
                                    lMember.MemberKey = CStr(lLevel.Properties.Item(19).Value)
                                End If
                                If Not IsDBNull(lLevel.Properties.Item(20).Value) Then
                                    lMember.MemberIsPlaceholder = CBool(lLevel.Properties.Item(20).Value)
                                End If
                                If Not IsDBNull(lLevel.Properties.Item(21).Value) Then
                                    lMember.MemberIsData = CBool(lLevel.Properties.Item(21).Value)
                                End If
                            Catch ee As Exception
                            End Try
                            ' The property unique name here is prefixed with the next level's
                            ' unique name (for example "[Market].[City].[Population]"), not with
                            ' this member's unique name as in the other loaders. The match at 420
                            ' compares only the plain property Name, so the built name is only
                            ' stored on the property.
                            If ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                                Dim lCustomMemberProperty As MemberProperty
                                Dim lMemberList As String
                                For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                                    lCustomMemberProperty = New MemberProperty(lMember)
                                    lMemberList = String.Empty
                                    lMemberList = lMemberList & ParentLevel.NextLevel.UniqueName & "."
                                    lMemberList = lMemberList & "["
                                    lMemberList = lMemberList & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                                    lMemberList = lMemberList & "]"
                                    lCustomMemberProperty.UniqueName = lMemberList
                                    If Not lLevel.Properties Is Nothing AndAlso lLevel.Properties.Count > 0 Then
                                        For Each lDisplyatineProperty As Microsoft.AnalysisServices.AdomdClient.Property In lLevel.Properties


                                            If lDisplyatineProperty.Name.Equals(ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name) Then

                                                Try
                                                    Dim lPositionInMemberName As Integer
                                                    Dim lStringMeasureValue As String
                                                    ' The property name is shortened with the same rule
                                                    ' as in ExtractAdomdChildren. "[Population]" becomes
                                                    ' "Population", and a dotted name keeps only its
                                                    ' last bracketed part.
                                                    lPositionInMemberName = InStrRev(lDisplyatineProperty.Name, "].[")
                                                    If lPositionInMemberName > 0 Then
                                                        lStringMeasureValue = Mid(lDisplyatineProperty.Name, lPositionInMemberName + Len("].["))
                                                    Else
                                                        lStringMeasureValue = Replace(lDisplyatineProperty.Name, "[", "")
                                                    End If
                                                    lStringMeasureValue = Replace(lStringMeasureValue, "]", "")
                                                    lCustomMemberProperty.Name = lStringMeasureValue
                                                    lCustomMemberProperty.Value = lDisplyatineProperty.Value
                                                    lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                                Catch ex As Exception
                                                End Try
                                            End If
                                        Next
                                    End If

                                Next
                            End If


                            mvarChildren.Add(lMember)
                        Next
                    End If
                Else

                End If
            Catch ex As Exception

            Finally
                ' Whatever happened above, this Finally block guarantees a non-null collection for
                ' the Count checks that follow.
                If mvarChildren Is Nothing Then
                    mvarChildren = New Members(Me.Level, Me)
                End If
            End Try

            If mvarChildren.Count > 0 Then
                Return mvarChildren
            Else
                Try
                    ' First fallback: the MEMBERS schema rowset on the database's active
                    ' connection, or on a temporary connection when that query fails.
                    Call ExtractChildren()


                Catch ex As Exception
                Finally
                    If mvarChildren Is Nothing Then
                        mvarChildren = New Members(Me.Level, Me)
                    End If
                End Try

                If mvarChildren.Count > 0 Then
                    Return mvarChildren
                Else
                    Try

                        Dim lAdomdConnection As AdomdConnection
                        lAdomdConnection = Cube.GetOlapConnection()
                        If lAdomdConnection Is Nothing Then
                            Exit Try
                        End If
                        ' The second fallback runs only on an existing, open cube connection. A
                        ' missing or closed connection skips it.
                        If Not (lAdomdConnection.State = ConnectionState.Open) Then
                            Exit Try
                        End If

                        ' The connection's cached schema is refreshed before the rowset query.
                        ' ExtractChildren(connection) then also queries the member-properties
                        ' rowset for each child.
                        lAdomdConnection.RefreshMetadata()
                        Call ExtractChildren(lAdomdConnection)


                    Catch ex As Exception
                    Finally
                        If mvarChildren Is Nothing Then
                            mvarChildren = New Members(Me.Level, Me)
                        End If
                    End Try

                    If mvarChildren.Count > 0 Then
                        Return mvarChildren
                    Else
                        Try
                            ' Last fallback. The Children getter stores its search result in
                            ' mvarChildren, which is returned next, so the property is read only
                            ' for that effect.
                            Dim lChildren As Members = Children

                        Catch ex As Exception
                        Finally
                            If mvarChildren Is Nothing Then
                                mvarChildren = New Members(Me.Level, Me)
                            End If
                        End Try
                        Return mvarChildren
                    End If
                End If
            End If
        End Get
    End Property
#End Region
    ''' <summary>
    ''' Raised by Children when ChildCount exceeds MemberAlertLimit. The handler receives the search
    ''' conditions ByRef, so it can change them before the search runs, and it can set Cancel to
    ''' stop the load.
    ''' </summary>
    Public Event OnMemberCountAlert(ByVal MemberCount As Integer, ByRef MemberSearchConditions As MemberSearchConditions, ByRef Cancel As Boolean)

    ''' <summary>
    ''' Search-based counterpart of AdomdChildren. When the cache is empty it builds a single
    ''' OperatorNone/Unlimited condition starting at this member, with MaxCount equal to the alert
    ''' limit, and runs FindChildren. For example, with a limit of 500 and ChildCount 800, the event
    ''' fires; if the handler cancels, the empty cache is returned and the next read asks again.
    ''' </summary>
    Public ReadOnly Property Children() As Members
        Get
            If mvarChildren Is Nothing Then
                mvarChildren = New Members(Me.Level, Me)
            End If
            If mvarChildren.Count = 0 Then
                Dim lChildCount As Integer
                Dim SearchConditions As MemberSearchConditions
                Dim SearchCondition As MemberSearchCondition
                Dim lCancel As Boolean

                ' ChildCount may run an MDX count query, so the alert check can cost a server
                ' round trip even before any search.
                lChildCount = Me.ChildCount
                SearchConditions = New MemberSearchConditions
                SearchCondition = New MemberSearchCondition(Me, SearchOperatorTypeEnum.OperatorNone, SearchConditionTypeEnum.Unlimited, "")
                SearchCondition.MaxCount = mvarMemberAlertLimit
                With SearchConditions
                    .Add(SearchCondition)
                End With
                If lChildCount > mvarMemberAlertLimit Then
                    RaiseEvent OnMemberCountAlert(lChildCount, SearchConditions, lCancel)
                    If lCancel Then
                        Return mvarChildren
                    End If
                End If
                ' The search result replaces the collection object, so AdomdChildren and this
                ' property return whatever MemberSearch.Search produced.
                mvarChildren = FindChildren(SearchConditions)
            End If
            Return mvarChildren
        End Get
    End Property
    ''' <summary>
    ''' Returns the cached full property list. When it is empty, the list is fetched from
    ''' MemberSearch.GetAllMemberProperties and replaces the collection. An empty fetch result means
    ''' the fetch runs again on the next read.
    ''' </summary>
    Public ReadOnly Property MemberProperties() As MemberProperties
        Get
            If mvarMemberProperties.Count > 0 Then
                Return mvarMemberProperties
            Else
                Dim lSearch As MemberSearch
                lSearch = New MemberSearch
                mvarMemberProperties = MemberSearch.GetAllMemberProperties(Me)
                Return mvarMemberProperties
            End If
        End Get
    End Property
    ''' <summary>
    ''' Appends to the full property list. A non-empty list stops MemberProperties from fetching, so
    ''' properties added here become the whole cached list.
    ''' </summary>
    Public Sub AddMemberProperty(ByVal mp As MemberProperty)
        mvarMemberProperties.Add(mp)
    End Sub
    ''' <summary>
    ''' Returns the cached custom properties. Otherwise it fills them with the user-defined entries
    ''' of MemberProperties, and when every one of those has a Nothing value it re-queries
    ''' MemberSearch.GetCustomMemberProperties. For values Nothing, Nothing, "x" the flag goes True,
    ''' True, False, so the filtered list is kept. If no entry is user-defined, the flag stays False
    ''' and no query is made.
    ''' </summary>
    Public ReadOnly Property CustomMemberProperties() As MemberProperties
        Get
            Dim lSearch As MemberSearch
            Dim lCount As Integer
            Dim lMaxFound As Boolean
            If mvarCustomMemberProperties.Count > 0 Then
                Return mvarCustomMemberProperties
            Else
                ' Reading MemberProperties here triggers the fetch of the full list when it is
                ' empty.
                If Me.MemberProperties.Count > 0 Then

                    If mvarCustomMemberProperties.Count = 0 Then
                        For lCount = 0 To mvarMemberProperties.Count - 1
                            If mvarMemberProperties.Item(lCount).IsUserDefined Then
                                mvarCustomMemberProperties.Add(mvarMemberProperties.Item(lCount))
                            End If
                        Next
                    End If
                End If
                If mvarCustomMemberProperties.Count > 0 Then
                    lMaxFound = True
                    For lCount = 0 To mvarCustomMemberProperties.Count - 1
                        lMaxFound = lMaxFound And (mvarCustomMemberProperties.Item(lCount).Value Is Nothing)
                    Next
                End If
                If lMaxFound Then
                    lSearch = New MemberSearch
                    mvarCustomMemberProperties = MemberSearch.GetCustomMemberProperties(Me)
                End If
                If mvarCustomMemberProperties.Count > 0 Then
                    ' Clearing each tooltip field before reading its property forces a rebuild,
                    ' because both getters build only when their field is empty. The rebuilt
                    ' LongTooltip then includes the newly loaded custom properties.
                    mvarShortTooltip = ""
                    mvarShortTooltip = ShortTooltip
                    mvarLongTooltip = ""
                    mvarLongTooltip = LongTooltip
                End If
                Return mvarCustomMemberProperties
            End If
        End Get
    End Property
    ''' <summary>
    ''' Same as CustomMemberProperties, except that every entry of MemberProperties is copied, not
    ''' only the user-defined ones.
    ''' </summary>
    Public ReadOnly Property CustomMemberProperties_ParentChilde() As MemberProperties
        Get
            Dim lSearch As MemberSearch
            Dim lCount As Integer
            Dim lMaxFound As Boolean
            If mvarCustomMemberProperties.Count > 0 Then
                Return mvarCustomMemberProperties
            Else
                If Me.MemberProperties.Count > 0 Then

                    For lCount = 0 To mvarMemberProperties.Count - 1
                        mvarCustomMemberProperties.Add(mvarMemberProperties.Item(lCount))

                    Next
                End If
                If mvarCustomMemberProperties.Count > 0 Then
                    lMaxFound = True
                    For lCount = 0 To mvarCustomMemberProperties.Count - 1
                        lMaxFound = lMaxFound And (mvarCustomMemberProperties.Item(lCount).Value Is Nothing)
                    Next
                End If
                If lMaxFound Then
                    lSearch = New MemberSearch
                    mvarCustomMemberProperties = MemberSearch.GetCustomMemberProperties(Me)
                End If
                If mvarCustomMemberProperties.Count > 0 Then
                    mvarShortTooltip = ""
                    mvarShortTooltip = ShortTooltip
                    mvarLongTooltip = ""
                    mvarLongTooltip = LongTooltip
                End If
                Return mvarCustomMemberProperties
            End If
        End Get
    End Property
    ''' <summary>
    ''' When the cache is empty, this skips the filtering step and queries
    ''' MemberSearch.GetCustomMemberProperties directly. The flag is forced to True, so the query
    ''' runs on every empty-cache read.
    ''' </summary>
    Public ReadOnly Property CustomMemberProperties_ForceSearch() As MemberProperties
        Get
            Dim lSearch As MemberSearch
            Dim lMaxFound As Boolean
            If mvarCustomMemberProperties.Count > 0 Then
                Return mvarCustomMemberProperties
            Else
                lMaxFound = True

                If lMaxFound Then
                    lSearch = New MemberSearch
                    mvarCustomMemberProperties = MemberSearch.GetCustomMemberProperties(Me)
                End If
                If mvarCustomMemberProperties.Count > 0 Then
                    mvarShortTooltip = ""
                    mvarShortTooltip = ShortTooltip
                    mvarLongTooltip = ""
                    mvarLongTooltip = LongTooltip
                End If
                Return mvarCustomMemberProperties
            End If
        End Get
    End Property
    ''' <summary>
    ''' Unlike the other custom-property getters, this one ignores the cache. It queries
    ''' GetCustomMemberPropertiesForPropertyDialog on every read, replaces
    ''' mvarCustomMemberProperties with the result, and rebuilds both tooltips when that result is
    ''' non-empty.
    ''' </summary>
    Public ReadOnly Property CustomMemberProperties_ForceSearchForPropertyDialog() As MemberProperties
        Get
            Dim lSearch As MemberSearch
            lSearch = New MemberSearch
            mvarCustomMemberProperties = MemberSearch.GetCustomMemberPropertiesForPropertyDialog(Me)
            If mvarCustomMemberProperties.Count > 0 Then
                mvarShortTooltip = ""
                mvarShortTooltip = ShortTooltip
                mvarLongTooltip = ""
                mvarLongTooltip = LongTooltip
            End If
            Return mvarCustomMemberProperties

        End Get
    End Property

    ''' <summary>
    ''' Finds this member's own level within its hierarchy, matching the level's UniqueName against
    ''' LevelName first and LevelUniqueName second. It returns Nothing when the hierarchy, its level
    ''' list or a match is missing. Callers use ParentLevel.NextLevel as the children's level, so a
    ''' Nothing here makes those accesses throw.
    ''' </summary>
    Public ReadOnly Property ParentLevel() As Level
        Get
            Dim lLvl As Level
            Dim lHierarchy As Heirarchy
            lHierarchy = Heirarchy
            If lHierarchy Is Nothing Then
                Return Nothing
            End If
            If lHierarchy.Levels Is Nothing Then
                Return Nothing
            End If
            If lHierarchy.Levels.Count <= 0 Then
                Return Nothing
            End If
            '----------for case of USER in essbase server
            For Each lLvl In lHierarchy.Levels
                If lLvl.UniqueName.Equals(LevelName) Then
                    Return lLvl
                End If
            Next
            For Each lLvl In lHierarchy.Levels
                If lLvl.UniqueName.Equals(LevelUniqueName) Then
                    Return lLvl
                End If
            Next
            Return Nothing
        End Get
    End Property
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy Implements IHierarchy.Heirarchy
        Get
            Return mvarLevel.Heirarchy
        End Get
    End Property
    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarLevel.Dimension
        End Get
    End Property
    ''' <summary>True for a member of the measures dimension.</summary>
    Public ReadOnly Property IsMeasureMember() As Boolean
        Get
            Return Dimension IsNot Nothing AndAlso Dimension.IsMeasureDimension
        End Get
    End Property
    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarLevel.Cube
        End Get
    End Property
    Public ReadOnly Property Database() As Database
        Get
            Return mvarLevel.Database
        End Get
    End Property
    Public ReadOnly Property Server() As Server
        Get
            Return mvarLevel.Server
        End Get
    End Property
    Public ReadOnly Property Client() As Client
        Get
            Return mvarLevel.Client
        End Get
    End Property
#Region "Member Search"
    ''' <summary>
    ''' A negative value falls back to Globals.DEFAULT_MEMBER_ALERT. Zero is accepted, so any member
    ''' with children would then raise the alert.
    ''' </summary>
    Public Property MemberAlertLimit() As Integer
        Get
            Return mvarMemberAlertLimit
        End Get
        Set(ByVal Value As Integer)
            If Value < 0 Then
                mvarMemberAlertLimit = Globals.DEFAULT_MEMBER_ALERT
            Else
                mvarMemberAlertLimit = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Runs the MDX count in GetTrueChildrenCount on every read. The result is not cached.
    ''' </summary>
    Public ReadOnly Property TrueChildCount() As Integer
        Get
            Return GetTrueChildrenCount()
        End Get
    End Property
    ''' <summary>
    ''' A positive stored cardinality is returned directly with no query. Otherwise, parent-child
    ''' hierarchies count through GetTrueChildrenCount, and other hierarchies run that count only
    ''' when the cardinality equals the server's LargeLevelTreshold.
    ''' </summary>
    Public ReadOnly Property ChildCount() As Integer
        Get
            Dim CurrentMemberChildrenCount As Integer
            If Me.MemberChildrenCardinality > 0 Then
                Return Me.MemberChildrenCardinality
            End If
            If Heirarchy.IsParentChildHierarchy Then
                CurrentMemberChildrenCount = Me.GetTrueChildrenCount
            Else
                CurrentMemberChildrenCount = Me.MemberChildrenCardinality
                If CurrentMemberChildrenCount = Me.Server.LargeLevelTreshold Then
                    CurrentMemberChildrenCount = Me.GetTrueChildrenCount()
                End If
            End If
            ' Only members whose LevelDepth is at least the hierarchy's level count return the
            ' count computed above.
            If LevelDepth < Heirarchy.Levels.Count Then

                Return 100
            Else
                Return CurrentMemberChildrenCount
            End If
        End Get
    End Property
#End Region

    Public ReadOnly Property LevelDef() As Microsoft.AnalysisServices.AdomdClient.Level
        Get
            Return Me.Level.LevelDef
        End Get
    End Property
    Public ReadOnly Property AdomdLevel() As Microsoft.AnalysisServices.AdomdClient.Level
        Get
            Return Me.Level.AdomdLevel
        End Get
    End Property
    ''' <summary>
    ''' Returns Nothing whenever the level has no LevelDef, even if an ADOMD member was stored. This
    ''' gate decides whether AdomdChildren, GetChildren and the ADOMD loaders can be used.
    ''' </summary>
    Public ReadOnly Property MemberDef() As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            Try
                If LevelDef Is Nothing Then

                    Return Nothing
                Else
                    Return mvarMemberDef

                End If

            Catch ex As Exception
            End Try
            Return mvarMemberDef

        End Get

    End Property
    Public ReadOnly Property AdomdMember() As Microsoft.AnalysisServices.AdomdClient.Member
        Get
            If AdomdLevel Is Nothing Then
                Return Nothing
            Else
                Return Nothing
            End If
        End Get
    End Property
    Public Overrides ReadOnly Property Level() As Level
        Get
            Return mvarLevel
        End Get
    End Property
#Region "ILocalization Members"
    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization

    End Sub
    ''' <summary>
    ''' The setter maps the language to a specific culture only when the value changes. Croatian,
    ''' French, German and Spanish map to hr-HR, fr-FR, de-DE and es-ES. Any other value keeps the
    ''' previous culture, which the first change initialises.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = Globalization.CultureInfo.CurrentCulture
                    mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.Default
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Before building the text, this reads SelectedLanguage from the open form named "FormMain" by
    ''' reflection. When that language differs from this member's, the getter adopts it, switches
    ''' the resource culture and clears the cached text. Any failure, such as no such form being
    ''' open, is swallowed and the current language is kept.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            Try
                Dim myfm As System.Windows.Forms.Form
                myfm = System.Windows.Forms.Application.OpenForms.Item("FormMain")
                Dim myPI As System.Reflection.PropertyInfo = myfm.GetType().GetProperty("SelectedLanguage")
                Dim lSelectedLanguageObj As Object = myPI.GetValue(myfm, Nothing)
                Dim lSelectedLanguage As LanguageEnum = CType(lSelectedLanguageObj, LanguageEnum)
                If lSelectedLanguage <> SelectedLanguage Then
                    SelectedLanguage = lSelectedLanguage

                    ' Culture on the generated resource class is shared, so this switch affects
                    ' every later label lookup through CubePlayerLocalization, not only this
                    ' member's.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""

                End If

            Catch ex As Exception
            End Try
            If mvarShortTooltip.Equals(String.Empty) Then
                ' The padded labels line up the ": " separators. When the array does not hold
                ' exactly five entries, the raw resource labels are used with " : " instead.
                Dim strArray() As String = ReturnCorrectedToolTipTExt()
                If strArray.Length = 5 Then
                    mvarShortTooltip = mvarShortTooltip & strArray(0) & ": " & MemberCaption & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & strArray(1) & ": " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & strArray(2) & ": " & Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & strArray(3) & ": " & Level.Caption & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & strArray(4) & ": " & UniqueName
                Else
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_NAME & " : " & MemberCaption & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_DIMENSION & " : " & Dimension.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_HIERARCHY & " : " & Heirarchy.Name & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_LEVEL & " : " & Level.Caption & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME & " : " & UniqueName
                End If


                ' Trim removes the padding and line ends at both ends of the finished text.
                mvarShortTooltip = mvarShortTooltip.Trim()
            End If
            Return mvarShortTooltip
        End Get
    End Property
    ''' <summary>
    ''' Pads the five tooltip labels to a common width plus two spaces. For the labels "Name",
    ''' "Dimension", "Hierarchy", "Level" and "Unique name" the longest has 11 characters, so "Name"
    ''' gets 7 + 2 spaces and every label ends up 13 characters long. The labels are joined with
    ''' "||" and split again, so a label that itself contains "||" yields more than five entries.
    ''' </summary>
    Private Function ReturnCorrectedToolTipTExt() As String()
        Dim strArray() As String = Nothing
        Try
            Dim strMaxLenStr As String
            Dim strOriginal As String
            Dim intAdded As Integer
            Dim intBlancos As Integer
            Dim strAddBlancos As String
            Dim strLabel As String
            strOriginal = My.Resources.CubePlayerLocalization.Z00001_NAME + "||" + My.Resources.CubePlayerLocalization.Z00001_DIMENSION + "||" + My.Resources.CubePlayerLocalization.Z00001_HIERARCHY + "||" + My.Resources.CubePlayerLocalization.Z00001_LEVEL + "||" + My.Resources.CubePlayerLocalization.Z00001_UNIQUE_NAME
            strMaxLenStr = ""
            strArray = Split(strOriginal, "||")

            For Each strLabel In strArray
                ' Using >= means a later label of equal length wins, but only the length is used
                ' afterwards.
                If strLabel.Length >= strMaxLenStr.Length Then
                    strMaxLenStr = strLabel
                End If
            Next

            intAdded = 0
            strAddBlancos = ""
            strAddBlancos = "  "

            For iii As Integer = 0 To strArray.Length - 1

                intAdded = strMaxLenStr.Length - strArray(iii).Length
                strAddBlancos = "  "
                For jjj As Integer = 0 To intAdded - 1
                    strAddBlancos = strAddBlancos & " "

                Next
                strArray(iii) = strArray(iii) & strAddBlancos
            Next
        Catch ex As Exception

        End Try
        Return strArray

    End Function
    ''' <summary>
    ''' Built once while the field is empty, with fixed English labels. It reads
    ''' mvarCustomMemberProperties directly, so it never triggers a property fetch; the Custom*
    ''' getters clear this field after loading so the properties appear. A property with a Nothing
    ''' value is listed with an empty value.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get


            If mvarLongTooltip.Equals(String.Empty) Then
                mvarLongTooltip = mvarLongTooltip & "Server name: " & Server.DisplayName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Database name: " & Database.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Cube name: " & Cube.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Dimension name: " & Dimension.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Hierarchy name: " & Heirarchy.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Level name: " & Level.Name & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Member name: " & Name
                If mvarCustomMemberProperties IsNot Nothing Then
                    If mvarCustomMemberProperties.Count > 0 Then
                        mvarLongTooltip = mvarLongTooltip & vbCrLf

                        Dim lType As MemberProperty
                        For Each lType In mvarCustomMemberProperties

                            mvarLongTooltip = mvarLongTooltip & lType.Name & " : " & If(lType.Value Is Nothing, "", lType.Value.ToString) & vbCrLf

                        Next lType

                    End If
                End If
                mvarLongTooltip = mvarLongTooltip.Trim()
            End If
            Return mvarLongTooltip
        End Get
    End Property
    ''' <summary>
    ''' Used by the loaders to attach properties to a freshly created child. The collection is
    ''' recreated if it was set to Nothing by a search that returned Nothing.
    ''' </summary>
    Friend Sub AddCustomMemberProperty(ByRef MyProperty As MemberProperty)
        If mvarCustomMemberProperties Is Nothing Then
            mvarCustomMemberProperties = New MemberProperties(Me)
        End If
        mvarCustomMemberProperties.Add(MyProperty)
    End Sub

    Friend Sub AddStandardMemberProperty(ByRef MyProperty As MemberProperty)

    End Sub

    ''' <summary>
    ''' Loads children from the MEMBERS schema rowset, with restrictions on catalog, cube,
    ''' dimension, hierarchy and this member's unique name. TREE_OP 1 selects the children of that
    ''' member. It uses the database's active connection and falls back to a private connection when
    ''' that query throws. All failures are swallowed.
    ''' </summary>
    Friend Sub ExtractChildren()
        Dim lDataSet As DataTable
        Dim lAdomdConnection As AdomdConnection
        Dim lStoreDisposeConnection As Boolean = False
        Try
            Dim lRelationRestriction(11) As String
            lRelationRestriction(0) = Database.Name
            lRelationRestriction(1) = Nothing
            lRelationRestriction(2) = Cube.Name
            lRelationRestriction(3) = Dimension.UniqueName
            lRelationRestriction(4) = Heirarchy.UniqueName
            lRelationRestriction(5) = Nothing
            lRelationRestriction(6) = Nothing
            lRelationRestriction(7) = Nothing
            lRelationRestriction(8) = UniqueName
            lRelationRestriction(9) = Nothing
            lRelationRestriction(10) = Nothing
            lRelationRestriction(11) = "1" 'Tree op depth

            Try

                ' With no active connection the query is skipped, the data table stays Nothing,
                ' and nothing is loaded.
                If Database.ActiveConnection Is Nothing Then
                    Exit Try
                End If

                If Database.Cubes.Count < 0 Then
                End If

                lDataSet = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Members, lRelationRestriction).Tables(0)

            Catch ex As Exception

                ' Fallback connection opened from the database connection string.
                ' lStoreDisposeConnection records that this method owns it, so Finally disposes
                ' only this connection and never the shared active one.
                lAdomdConnection = New AdomdConnection(Database.ConnectionString)
                lStoreDisposeConnection = True
                lAdomdConnection.Open()
                lDataSet = lAdomdConnection.GetSchemaDataSet(AdomdSchemaGuid.Members, lRelationRestriction).Tables(0)
            End Try
            If Not lDataSet Is Nothing Then
                If lDataSet.Rows Is Nothing Then
                    Exit Sub
                End If
                If lDataSet.Rows.Count <= 0 Then
                    Exit Sub
                End If
                Dim lAdomdDataRow As DataRow
                Dim lMember As Member
                For Each lAdomdDataRow In lDataSet.Rows
                    ' Every row becomes a member on ParentLevel.NextLevel without an ADOMD
                    ' definition, so these children cannot use the ADOMD loaders themselves.
                    lMember = New Member(ParentLevel.NextLevel)
                    lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                    If Not IsDBNull(lAdomdDataRow("MEMBER_NAME")) Then
                        lMember.Name = CStr(lAdomdDataRow("MEMBER_NAME"))
                    End If
                    If Not IsDBNull(lAdomdDataRow("MEMBER_UNIQUE_NAME")) Then
                        lMember.UniqueName = CStr(lAdomdDataRow("MEMBER_UNIQUE_NAME"))
                    End If

                    If Not IsDBNull(lAdomdDataRow("MEMBER_CAPTION")) Then
                        lMember.MemberCaption = CStr(lAdomdDataRow("MEMBER_CAPTION"))
                    End If

                    If Not IsDBNull(lAdomdDataRow("CHILDREN_CARDINALITY")) Then
                        lMember.MemberChildrenCardinality = CInt(lAdomdDataRow("CHILDREN_CARDINALITY"))
                    End If


                    If lMember.UniqueName = Heirarchy.DefaultMember Then
                        lMember.MemberDefault = True
                    Else
                        lMember.MemberDefault = False
                    End If
                    ' The expression, key and flag columns are skipped for Oracle. Each one is
                    ' read in its own Try, so a missing column loses only that field instead of
                    ' the row.
                    If Not ServerType = OlapServerType.ORACLE Then
                        Try
                            If Not IsDBNull(lAdomdDataRow("EXPRESSION")) Then
                                lMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(lAdomdDataRow("EXPRESSION"))), vbCrLf, "")
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            If Not IsDBNull(lAdomdDataRow("MEMBER_KEY")) Then
                                lMember.MemberKey = CStr(lAdomdDataRow("MEMBER_KEY"))
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            If Not IsDBNull(lAdomdDataRow("IS_PLACEHOLDERMEMBER")) Then
                                lMember.MemberIsPlaceholder = CBool(lAdomdDataRow("IS_PLACEHOLDERMEMBER"))
                            End If
                        Catch ex As Exception
                        End Try
                        Try
                            If Not IsDBNull(lAdomdDataRow("IS_DATAMEMBER")) Then
                                lMember.MemberIsData = CBool(lAdomdDataRow("IS_DATAMEMBER"))
                            End If
                        Catch ex As Exception
                        End Try
                    End If


                    mvarChildren.Add(lMember)
                Next
            End If
        Catch ex As Exception

        Finally
            If Not lAdomdConnection Is Nothing Then
                If lStoreDisposeConnection = True Then
                    lAdomdConnection.Dispose()
                    lAdomdConnection = Nothing
                End If

            End If
        End Try
    End Sub

    ''' <summary>
    ''' Same MEMBERS rowset query as ExtractChildren, but on a connection the caller owns and does
    ''' not expect to be closed. For each child it also queries the member-properties rowset for
    ''' every next-level property. Columns are read without individual Try blocks, so a missing
    ''' column ends the whole load; children added before it stay.
    ''' </summary>
    Friend Sub ExtractChildren(ByRef MyConnection As AdomdConnection)
        Dim lDataSet As DataTable
        Try
            Dim lRelationRestriction(11) As String
            lRelationRestriction(0) = Database.Name
            lRelationRestriction(1) = Nothing
            lRelationRestriction(2) = Cube.Name
            lRelationRestriction(3) = Dimension.UniqueName
            lRelationRestriction(4) = Heirarchy.UniqueName
            lRelationRestriction(5) = Nothing
            lRelationRestriction(6) = Nothing
            lRelationRestriction(7) = Nothing
            lRelationRestriction(8) = UniqueName
            lRelationRestriction(9) = Nothing
            lRelationRestriction(10) = Nothing
            lRelationRestriction(11) = "1" 'Tree op depth

            If MyConnection Is Nothing Then
                Exit Sub
            End If
            lDataSet = MyConnection.GetSchemaDataSet(AdomdSchemaGuid.Members, lRelationRestriction).Tables(0)

            If Not lDataSet Is Nothing Then
                If lDataSet.Rows Is Nothing Then
                    Exit Sub
                End If
                If lDataSet.Rows.Count <= 0 Then
                    Exit Sub
                End If
                Dim lAdomdDataRow As DataRow
                Dim lMember As Member
                For Each lAdomdDataRow In lDataSet.Rows
                    lMember = New Member(ParentLevel.NextLevel)
                    lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                    If Not IsDBNull(lAdomdDataRow("MEMBER_NAME")) Then
                        lMember.Name = CStr(lAdomdDataRow("MEMBER_NAME"))
                    End If
                    If Not IsDBNull(lAdomdDataRow("MEMBER_UNIQUE_NAME")) Then
                        lMember.UniqueName = CStr(lAdomdDataRow("MEMBER_UNIQUE_NAME"))
                    End If

                    If Not IsDBNull(lAdomdDataRow("MEMBER_CAPTION")) Then
                        lMember.MemberCaption = CStr(lAdomdDataRow("MEMBER_CAPTION"))
                    End If

                    If Not IsDBNull(lAdomdDataRow("CHILDREN_CARDINALITY")) Then
                        lMember.MemberChildrenCardinality = CInt(lAdomdDataRow("CHILDREN_CARDINALITY"))
                    End If


                    If lMember.UniqueName = Heirarchy.DefaultMember Then
                        lMember.MemberDefault = True
                    Else
                        lMember.MemberDefault = False
                    End If
                    If Not IsDBNull(lAdomdDataRow("EXPRESSION")) Then
                        lMember.MemberExpression = Replace(CommonRoutines.OptimizeMdxCommand(CStr(lAdomdDataRow("EXPRESSION"))), vbCrLf, "")
                    End If

                    If Not IsDBNull(lAdomdDataRow("MEMBER_KEY")) Then
                        lMember.MemberKey = CStr(lAdomdDataRow("MEMBER_KEY"))
                    End If
                    If Not IsDBNull(lAdomdDataRow("IS_PLACEHOLDERMEMBER")) Then
                        lMember.MemberIsPlaceholder = CBool(lAdomdDataRow("IS_PLACEHOLDERMEMBER"))
                    End If
                    If Not IsDBNull(lAdomdDataRow("IS_DATAMEMBER")) Then
                        lMember.MemberIsData = CBool(lAdomdDataRow("IS_DATAMEMBER"))
                    End If
                    ' For each next-level property, every matching row of the member-properties
                    ' rowset adds one MemberProperty with name and caption. No property value is
                    ' read here.
                    If ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                        Dim lCustomMemberProperty As MemberProperty
                        Dim lMemberList As String
                        For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                            lCustomMemberProperty = New MemberProperty(lMember)
                            lMemberList = String.Empty
                            lMemberList = lMemberList & UniqueName & "."
                            lMemberList = lMemberList & "["
                            lMemberList = lMemberList & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                            lMemberList = lMemberList & "]"
                            Dim lDataSet_Property As DataTable
                            Try
                                Dim lRelationRestrictionProperty(8) As String
                                lRelationRestrictionProperty(0) = Database.Name
                                lRelationRestrictionProperty(1) = Nothing
                                lRelationRestrictionProperty(2) = Cube.Name
                                lRelationRestrictionProperty(3) = Dimension.UniqueName
                                lRelationRestrictionProperty(4) = Heirarchy.UniqueName
                                lRelationRestrictionProperty(5) = ParentLevel.NextLevel.UniqueName
                                ' The member restriction uses this parent member's unique name,
                                ' not the child's, so each child receives the same property rows.
                                lRelationRestrictionProperty(6) = UniqueName
                                lRelationRestrictionProperty(7) = ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name
                                lRelationRestrictionProperty(8) = Nothing
                                If MyConnection Is Nothing Then
                                    GoTo exitForm
                                End If
                                lDataSet_Property = MyConnection.GetSchemaDataSet(AdomdSchemaGuid.MemberProperties, lRelationRestrictionProperty).Tables(0)
                                If Not lDataSet_Property Is Nothing Then
                                    If lDataSet_Property.Rows Is Nothing Then
                                        GoTo exitForm
                                    End If
                                    If lDataSet_Property.Rows.Count <= 0 Then
                                        GoTo exitForm
                                    End If
                                    Dim lAdomdDataRow_Property As DataRow
                                    For Each lAdomdDataRow_Property In lDataSet_Property.Rows
                                        lCustomMemberProperty = New MemberProperty(lMember)
                                        lCustomMemberProperty.UniqueName = lMemberList

                                        If Not IsDBNull(lAdomdDataRow_Property("PROPERTY_NAME")) Then
                                            lCustomMemberProperty.Name = CStr(lAdomdDataRow_Property("PROPERTY_NAME"))
                                        End If
                                        If Not IsDBNull(lAdomdDataRow_Property("PROPERTY_CAPTION")) Then
                                            lCustomMemberProperty.Caption = CStr(lAdomdDataRow_Property("PROPERTY_CAPTION"))
                                        End If



                                        lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                    Next
                                End If
                            Catch ex As Exception
                            End Try
' The target of the GoTo jumps: reaching it moves on to the next property index.
exitForm:
                        Next
                    End If

                    mvarChildren.Add(lMember)
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub
#Region "Old"
#Region "Member Children"

#Region "Public Functions"
    ''' <summary>
    ''' Only the first search condition decides the path. OperatorNone with First or Last takes a
    ''' slice of the children and returns at once, without touching FilteredMembers. Any other
    ''' operator goes through MemberSearch.Search. If the result is empty while the stored
    ''' cardinality is positive, the search runs again and its MDX is recorded. Finally, found
    ''' members are registered in this member's Level.FilteredMembers.
    ''' </summary>
    Public Function GetChildrenByFilter(ByRef MySearchConditions As MemberSearchConditions, Optional ByVal MyInludeMemberProperties As Boolean = True, Optional ByVal MatchCase As Boolean = False) As Members
        Dim lMembres As Members
        Dim lMemberSearchCondition As MemberSearchCondition
        Dim lMemberCount As Integer
        ' ParentLevel.NextLevel must resolve here, before any argument is checked; otherwise the
        ' call throws.
        lMembres = New Members(ParentLevel.NextLevel, Me)
        Dim lmdx As String(), lHlpStr As String

        If MySearchConditions Is Nothing Then
            Return lMembres

        ElseIf MySearchConditions.Count <= 0 Then
            Return lMembres
        End If
        lMemberSearchCondition = MySearchConditions.Item(0)
        If lMemberSearchCondition Is Nothing Then
            Return lMembres
        End If
        If lMemberSearchCondition.OperatorType = SearchOperatorTypeEnum.OperatorNone Then
            Select Case lMemberSearchCondition.ConditionType
                Case SearchConditionTypeEnum.First
                    lMembres = GetChildrenByFirstX(lMemberSearchCondition.MaxCount)

                    ' The recorded MDX uses the condition's StartMember. With StartMember
                    ' "[Market].[East]" and MaxCount 10 the text reads
                    ' HEAD({AddCalculatedMembers([Market].[East].CHILDREN)},10), spread over
                    ' CR/LF-separated lines.
                    SearchMDX = "HEAD" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf & lMemberSearchCondition.StartMember.UniqueName & ".CHILDREN" & vbCrLf & ")" & vbCrLf & "}" & vbCrLf & "," & vbCrLf & lMemberSearchCondition.MaxCount.ToString & vbCrLf & ")"
                    Return lMembres
                Case SearchConditionTypeEnum.Last
                    lMembres = GetChildrenByLastX(lMemberSearchCondition.MaxCount)

                    SearchMDX = "TAIL" & vbCrLf & "(" & vbCrLf & "{" & vbCrLf & "AddCalculatedMembers" & vbCrLf & "(" & vbCrLf & lMemberSearchCondition.StartMember.UniqueName & ".CHILDREN" & vbCrLf & ")" & vbCrLf & "}" & vbCrLf & "," & vbCrLf & lMemberSearchCondition.MaxCount.ToString & vbCrLf & ")"
                    Return lMembres
            End Select
        Else
            lMembres = MemberSearch.Search(MySearchConditions, MatchCase)
        End If

        If lMembres Is Nothing Then
            lMembres = New Members(ParentLevel.NextLevel, Me)

        End If
        ' An OperatorNone condition of a type other than First or Last reaches this point with an
        ' empty collection. It is served here when the member has a positive cardinality.
        If lMembres.Count = 0 AndAlso Not MemberChildrenCardinality <= 0 Then
            lMembres = MemberSearch.Search(MySearchConditions, MatchCase)
            SearchMDX = MemberSearch.SearchMDXmemberSearch
        End If
        Try
            If lMembres.Count > 0 AndAlso Level IsNot Nothing Then
                Dim MemberIndex As Integer
                For MemberIndex = 0 To lMembres.Count - 1
                    Level.FilteredMembers.AddMember(lMembres.Item(MemberIndex))
                Next
            End If
        Catch ex As Exception
        End Try
        Return lMembres
    End Function
    Public Property SearchMDX() As String
        Get
            Return mvarSearchMDX
        End Get
        Set(ByVal Value As String)
            mvarSearchMDX = Value
        End Set
    End Property
    ''' <summary>
    ''' Asks the server for up to MyTotalMembers children that pass one ADOMD MemberFilter. For
    ''' example, "Name", "A" and MemberFilterType.BeginsWith select the children whose name starts
    ''' with A. It returns an empty collection when the stored cardinality is zero or less, and
    ''' swallows any failure, returning what was collected so far.
    ''' </summary>
    Private Function GetChildrenByFilter(ByVal MyPropertyName As String, ByVal MyPropertyValue As String, ByVal MyMemberFilterType As Microsoft.AnalysisServices.AdomdClient.MemberFilterType, ByVal MyTotalMembers As Integer, Optional ByVal MyInludeMemberProperties As Boolean = True) As Members
        Dim lFilters(0) As Microsoft.AnalysisServices.AdomdClient.MemberFilter
        Dim lLevels As Microsoft.AnalysisServices.AdomdClient.MemberCollection
        Dim lLevel As Microsoft.AnalysisServices.AdomdClient.Member
        Dim lMembres As Members
        Dim lMember As Member
        Dim lMemberProperty As MemberProperty
        Dim StringMemberProperty As String

        Dim lDimensionProperties() As String
        Dim lCustomMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        lMembres = New Members(ParentLevel.NextLevel, Me)


        Try
            If MemberChildrenCardinality > 0 Then
                lFilters(0) = New Microsoft.AnalysisServices.AdomdClient.MemberFilter(MyPropertyName, MyPropertyValue)
                lFilters(0).FilterType = MyMemberFilterType

            Else
                Return lMembres
            End If


            If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso MyInludeMemberProperties Then
                ReDim lDimensionProperties(ParentLevel.NextLevel.LevelProperties.Count - 1)
                Dim PropertyIndex As Integer
                For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                    lDimensionProperties(PropertyIndex) = ""

                    ' Here the property names are prefixed with the next level's unique name, such
                    ' as "[Market].[City].[Population]". Only properties the next level knows by
                    ' unique name are copied below.
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & ParentLevel.NextLevel.UniqueName & "."
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "["
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "]"
                Next
                lLevels = MemberDef.GetChildren(0, MyTotalMembers, lDimensionProperties, lFilters)
            Else
                lLevels = MemberDef.GetChildren(0, MyTotalMembers, lFilters)
            End If

            If lLevels Is Nothing Then
                Return lMembres

            ElseIf lLevels.Count <= 0 Then
                Return lMembres
            End If
            For Each lLevel In lLevels
                If ParentLevel.NextLevel.ServerType = OlapServerType.ORACLE Then
                    lMember = New Member(ParentLevel.NextLevel)
                    lMember.UniqueName = lLevel.UniqueName
                Else
                    lMember = New Member(ParentLevel.NextLevel, lLevel)
                End If
                lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                lMember.Name = lLevel.Name
                lMember.UniqueName = lLevel.UniqueName
                lMember.MemberCaption = lLevel.Caption
                lMember.MemberChildrenCardinality = lLevel.ChildCount


                If lMember.UniqueName = Heirarchy.DefaultMember Then
                    lMember.MemberDefault = True
                Else
                    lMember.MemberDefault = False
                End If

                If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso MyInludeMemberProperties Then
                    ' The measures-level exclusion is compared in upper case, so
                    ' "[MEASURES].[MEASURESLEVEL]" is excluded too.
                    If Not lLevel.MemberProperties Is Nothing AndAlso lLevel.MemberProperties.Count > 0 AndAlso Not UniqueName.ToUpper = ("[Measures].[MeasuresLevel]").ToUpper Then

                        For Each lDisplyatineProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty In lLevel.MemberProperties
                            If ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso ParentLevel.NextLevel.LevelProperties.ItemByUniqueName(lDisplyatineProperty.UniqueName) IsNot Nothing Then


                                lMemberProperty = New MemberProperty(lMember)
                                lMemberProperty.Name = lDisplyatineProperty.Name
                                lMemberProperty.UniqueName = lDisplyatineProperty.UniqueName
                                If lDisplyatineProperty.Value IsNot Nothing Then
                                    lMemberProperty.Value = lDisplyatineProperty.Value
                                End If
                                lMember.AddCustomMemberProperty(lMemberProperty)
                            End If
                        Next
                    End If
                End If
                lMembres.Add(lMember)
            Next
        Catch ex As Exception

        End Try
        Return lMembres
    End Function
    ''' <summary>
    ''' The start index is the total child count minus N, clamped at zero. With 25 children and N =
    ''' 10 the slice is items 15 to 24; with 5 children it starts at 0. Reading AdomdChildren here
    ''' loads the complete child list first.
    ''' </summary>
    Private Function GetChildrenByLastX(ByVal MyTotalMembers As Integer) As Members
        Dim TotalMembers As Long
        TotalMembers = 0
        If Not AdomdChildren Is Nothing Then
            TotalMembers = AdomdChildren.Count - MyTotalMembers
        ElseIf Not Children Is Nothing Then
            TotalMembers = Children.Count - MyTotalMembers
        Else
            TotalMembers = GetTrueChildrenCount() - MyTotalMembers
        End If
        If TotalMembers < 0 Then
            TotalMembers = 0
        End If
        Return GetChildren(TotalMembers, MyTotalMembers)
    End Function
    Private Function GetChildrenByFirstX(ByVal MyTotalMembers As Integer) As Members
        Return GetChildren(0, MyTotalMembers)
    End Function
    ''' <summary>
    ''' Copies up to len children starting at startIx. Members without an ADOMD definition copy from
    ''' Children, the others from AdomdChildren. len is clamped to the child count, but startIx +
    ''' len is not, so an out-of-range slice throws and the catch returns the still-empty
    ''' collection.
    ''' </summary>
    Private Function GetChildren(ByVal startIx As Long, ByVal len As Integer) As Members
        Dim lmember As Members
        lmember = New Members(ParentLevel.NextLevel, Me)

        Try

            If MemberChildrenCardinality <= 0 Then
                Return lmember
            End If
            If MemberDef Is Nothing Then

                Dim index As Integer = CInt(startIx)
                Dim cnt As Integer = len
                If cnt > Children.Count Then
                    cnt = Children.Count
                End If
                ' With cnt = 0 the bound is -1, which creates a zero-length array, so an empty
                ' slice adds nothing.
                Dim range() As Member = New Member(cnt - 1) {}
                Children.CopyTo(index, range, 0, cnt)
                lmember.AddRange(range)

            Else
                Dim cnt As Integer = len
                If cnt > AdomdChildren.Count Then
                    cnt = AdomdChildren.Count
                End If
                Dim rangelist As List(Of IBaseOlapElement) = AdomdChildren.GetRange(CInt(startIx), cnt)
                For Each item As IBaseOlapElement In rangelist
                    lmember.Add(item)
                Next
            End If

        Catch ex As Exception
        End Try
        Return lmember
    End Function
    ''' <summary>
    ''' Runs a fresh MemberSearch with MatchCase False for the given conditions. The result may be
    ''' whatever Search returns, and Children stores it as the cache.
    ''' </summary>
    Public Function FindChildren(ByRef SearchConditions As MemberSearchConditions) As Members
        Dim MaxMemberFound As Boolean
        Dim MemberSearch As MemberSearch

        MemberSearch = New MemberSearch()
        FindChildren = MemberSearch.Search(SearchConditions, False)
    End Function
#End Region

#Region "Private Methods"
    ''' <summary>
    ''' Counts the children, calculated members included, through a one-cell query. For
    ''' "[Market].[East]" on cube "Sample" it runs WITH MEMBER [Measures].[myChildrenCountMember] AS
    ''' 'Count(AddCalculatedMembers([Market].[East].CHILDREN))' SELECT {that measure} ON AXIS(0)
    ''' FROM [Sample]. A missing cell set gives 0, and query exceptions reach the caller.
    ''' </summary>
    Private Function GetTrueChildrenCount() As Integer
        Dim lCubeName As String
        lCubeName = NormalizeOlapItemString(Cube.Name)
        Dim lErrorInfo As VirtualErrorInfoBase
        Dim lMdxCommand As String = ""
        lMdxCommand = lMdxCommand & "WITH" & vbCrLf
        lMdxCommand = lMdxCommand & "MEMBER" & vbCrLf
        lMdxCommand = lMdxCommand & "[Measures].[myChildrenCountMember]" & vbCrLf
        lMdxCommand = lMdxCommand & "AS" & vbCrLf
        lMdxCommand = lMdxCommand & "'" & vbCrLf
        lMdxCommand = lMdxCommand & "Count"
        lMdxCommand = lMdxCommand & "(" & vbCrLf
        lMdxCommand = lMdxCommand & "AddCalculatedMembers" & vbCrLf
        lMdxCommand = lMdxCommand & "(" & vbCrLf
        lMdxCommand = lMdxCommand & UniqueName & ".CHILDREN" & vbCrLf
        lMdxCommand = lMdxCommand & ")" & vbCrLf
        lMdxCommand = lMdxCommand & ")" & vbCrLf
        lMdxCommand = lMdxCommand & "'" & vbCrLf
        lMdxCommand = lMdxCommand & "SELECT" & vbCrLf
        lMdxCommand = lMdxCommand & "{" & vbCrLf
        lMdxCommand = lMdxCommand & "[Measures].[myChildrenCountMember]" & vbCrLf
        lMdxCommand = lMdxCommand & "}" & vbCrLf
        lMdxCommand = lMdxCommand & "ON AXIS(0)" & vbCrLf
        lMdxCommand = lMdxCommand & "FROM" & vbCrLf
        lMdxCommand = lMdxCommand & lCubeName & vbCrLf

        lErrorInfo = Nothing
        Dim lCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet

        lCellSet = Me.Cube.ExecuteCellSet(lMdxCommand, lErrorInfo)
        If Not lCellSet Is Nothing Then
            ' The first cell holds the count. CInt turns a Nothing value into 0.
            Return CInt(lCellSet(0).Value)

        Else
            Return 0
        End If
    End Function
    ''' <summary>
    ''' For example, "Sales" becomes "[Sales]", "[Sales" becomes "[Sales]", and "[Sales]" is
    ''' returned unchanged.
    ''' </summary>
    Private Function NormalizeOlapItemString(ByVal ItemString As String) As String
        'adds egde brackets if not present on both spots
        'in order to use members, together with database names and such
        'in MDX statements
        NormalizeOlapItemString = ItemString
        If Not Left(ItemString, 1) = "[" Then
            NormalizeOlapItemString = "[" & NormalizeOlapItemString
        End If
        If Not Right(ItemString, 1) = "]" Then
            NormalizeOlapItemString = NormalizeOlapItemString & "]"
        End If
    End Function

    ''' <summary>
    ''' General ADOMD loader. It returns early when children are cached, tries the property-aware
    ''' cell set when the next level has properties, then ADOMD GetChildren with the property list
    ''' and an EndsWith filter. Without next-level properties it calls plain GetChildren. Every
    ''' exception is swallowed, leaving whatever was added.
    ''' </summary>
    Private Sub ExtractAdomdChildren()
        If mvarChildren Is Nothing Then
            mvarChildren = New Members(Me.Level, Me)
        End If
        If mvarChildren.Count > 0 Then
            Exit Sub
        End If
        Dim lmc As MemberCollection
        Dim lMember As Member
        Dim lMemberList As String
        Dim lLevel As Microsoft.AnalysisServices.AdomdClient.Member
        Dim lCustomMemberProperty As MemberProperty
        Dim lStringMeasureValue As String
        Dim lFilers() As Microsoft.AnalysisServices.AdomdClient.MemberFilter
        Dim lDimensionProperties() As String
        Dim lMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Try
            ' NextLevel is read here without a null check. When it is missing, the access throws
            ' and the outer catch ends the load with nothing added.
            If ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                ExtractAdomdChildrenbyCellSet()
                If mvarChildren.Count > 0 Then
                    Exit Sub
                End If
            End If
            If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 Then
                ReDim lDimensionProperties(ParentLevel.NextLevel.LevelProperties.Count - 1)

                For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                    lDimensionProperties(PropertyIndex) = ""
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & UniqueName & "."
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "["
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                    lDimensionProperties(PropertyIndex) = lDimensionProperties(PropertyIndex) & "]"
                Next
                ReDim lFilers(0)
                lFilers(0) = New Microsoft.AnalysisServices.AdomdClient.MemberFilter("UniqueName", "[")
                lFilers(0).FilterType = Microsoft.AnalysisServices.AdomdClient.MemberFilterType.EndsWith
                lmc = MemberDef.GetChildren(0, ParentLevel.NextLevel.Cardinality, lDimensionProperties, lFilers)

            Else
                lmc = MemberDef.GetChildren()

            End If


            If lmc Is Nothing Then
                Exit Sub
            End If
            If lmc.Count <= 0 Then
                Exit Sub
            End If


            For Each lLevel In lmc
                ' Oracle children get no ADOMD definition, only the unique name; other servers
                ' keep the ADOMD member as MemberDef.
                If ServerType = OlapServerType.ORACLE Then
                    lMember = New Member(Cube.LevelFromUniqueName(lLevel.LevelName))
                    lMember.UniqueName = lLevel.UniqueName
                Else
                    lMember = New Member(Cube.LevelFromUniqueName(lLevel.LevelName), lLevel)
                End If
                lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                lMember.Name = lLevel.Name
                lMember.UniqueName = lLevel.UniqueName
                lMember.MemberCaption = lLevel.Caption
                lMember.MemberChildrenCardinality = lLevel.ChildCount


                If lMember.UniqueName = Heirarchy.DefaultMember Then
                    lMember.MemberDefault = True
                Else
                    lMember.MemberDefault = False
                End If
                If ParentLevel.NextLevel IsNot Nothing AndAlso ParentLevel.NextLevel.LevelProperties.Count > 0 Then

                    For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                        lCustomMemberProperty = New MemberProperty(lMember)
                        lMemberList = ""
                        lMemberList = lMemberList & UniqueName & "."
                        lMemberList = lMemberList & "["
                        lMemberList = lMemberList & (ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name)
                        lMemberList = lMemberList & "]"
                        lCustomMemberProperty.UniqueName = lMemberList
                        If Not lLevel.MemberProperties Is Nothing AndAlso lLevel.MemberProperties.Count > 0 Then
                            For Each lMemberProperty In lLevel.MemberProperties
                                If lMemberProperty.UniqueName.Equals(lMemberList) Then
                                    Try
                                        Dim lPositionInMemberName As Integer
                                        lPositionInMemberName = InStrRev(lMemberProperty.Name, "].[")
                                        If lPositionInMemberName > 0 Then
                                            lStringMeasureValue = Mid(lMemberProperty.Name, lPositionInMemberName + Len("].["))
                                        Else
                                            lStringMeasureValue = Replace(lMemberProperty.Name, "[", "")
                                        End If
                                        lStringMeasureValue = Replace(lStringMeasureValue, "]", "")
                                        lCustomMemberProperty.Name = lStringMeasureValue
                                        lCustomMemberProperty.Value = lMemberProperty.Value
                                        lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                    Catch ex As Exception
                                    End Try
                                End If
                            Next
                        End If

                    Next
                End If


                mvarChildren.Add(lMember)
            Next
        Catch ex As Exception
        End Try


    End Sub
    ''' <summary>
    ''' Loads children and their next-level properties in one cell set. A calculated measure with a
    ''' GUID name returns the first next-level property for members on that level and "" otherwise.
    ''' The rows are AddCalculatedMembers of this member's children, with DIMENSION PROPERTIES
    ''' listing every next-level property. The text reads NextLevel.LevelProperties(0) without a
    ''' check, so callers invoke this method only when that list is non-empty.
    ''' </summary>
    Private Sub ExtractAdomdChildrenbyCellSet()
        Dim lMdxCommand As String = ""
        ' GetGUID gives the calculated measure a fresh name for each call, so it cannot clash with
        ' a measure already defined in the cube.
        Dim lHlpStr As String = "[Measures].[" & GetGUID(False, True) & "]" & "|"
        lMdxCommand = lMdxCommand & "WITH" & "|"
        lMdxCommand = lMdxCommand & "MEMBER" & "|"
        lMdxCommand = lMdxCommand & lHlpStr
        lMdxCommand = lMdxCommand & "AS" & "|"
        lMdxCommand = lMdxCommand & "'" & "|"
        lMdxCommand = lMdxCommand & "IIf" & "|"
        lMdxCommand = lMdxCommand & "(" & "|"
        lMdxCommand = lMdxCommand & Heirarchy.UniqueName & ".CurrentMember.Level.Name=" & """" & ParentLevel.NextLevel.Name & """,|"
        lMdxCommand = lMdxCommand & Heirarchy.UniqueName & ".CurrentMember.Properties(" & """" & ParentLevel.NextLevel.LevelProperties(0).Name & """)," & """""" & "|"
        lMdxCommand = lMdxCommand & ")" & "|"
        lMdxCommand = lMdxCommand & "|"
        lMdxCommand = lMdxCommand & "'" & "|"
        lMdxCommand = lMdxCommand & "SELECT" & "|"
        lMdxCommand = lMdxCommand & "{" & "|"
        lMdxCommand = lMdxCommand & lHlpStr
        lMdxCommand = lMdxCommand & "}" & "|"
        lMdxCommand = lMdxCommand & "ON AXIS(0)" & "|"
        lMdxCommand = lMdxCommand & "," & "|"
        lMdxCommand = lMdxCommand & "AddCalculatedMembers|(|"
        lMdxCommand = lMdxCommand & "{" & "|"
        lMdxCommand = lMdxCommand & UniqueName & ".CHILDREN" & "|"
        lMdxCommand = lMdxCommand & "}" & "|"
        lMdxCommand = lMdxCommand & ")|"
        lMdxCommand = lMdxCommand & "DIMENSION PROPERTIES" & "|"
        Dim lCalculatedProperties As String
        lCalculatedProperties = ""
        If ParentLevel.NextLevel IsNot Nothing Then
            For PropertyIndex = 0 To ParentLevel.NextLevel.LevelProperties.Count - 1
                If lCalculatedProperties = "" Then
                    ' The property list is joined with ",|". For next level "[Market].[City]" with
                    ' properties Population and Area the list reads
                    ' "[Market].[City].[Population],|[Market].[City].[Area]".
                    lCalculatedProperties = lCalculatedProperties & ParentLevel.NextLevel.UniqueName & "." & "[" & ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name & "]"
                Else
                    lCalculatedProperties = lCalculatedProperties & "," & "|" & ParentLevel.NextLevel.UniqueName & "." & "[" & ParentLevel.NextLevel.LevelProperties(PropertyIndex).Name & "]"
                End If
            Next
        End If
        lMdxCommand = lMdxCommand & lCalculatedProperties & "|"
        lMdxCommand = lMdxCommand & "ON AXIS(1)" & "|"
        lMdxCommand = lMdxCommand & "FROM" & "|"
        lMdxCommand = lMdxCommand & "[" & Cube.Name & "]"
        lMdxCommand = CommonRoutines.OptimizeMdxCommand(lMdxCommand)
        Dim lCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim lErrorInfo As VirtualErrorInfoBase
        Dim lMember As Member
        Dim lAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim lMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Dim lCustomMemberProperty As MemberProperty
        Dim lPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Try
            lErrorInfo = Nothing
            lCellSet = Cube.ExecuteCellSet(lMdxCommand, lErrorInfo)
            If lCellSet IsNot Nothing Then
                If lCellSet IsNot Nothing AndAlso lCellSet.Axes(1) IsNot Nothing AndAlso lCellSet.Axes(1).Positions.Count > 0 Then

                    For Each lPosition In lCellSet.Axes(1).Positions


                        If lPosition.Members.Count > 0 Then
                            For Each lAdomdMember In lPosition.Members
                                'we have to reload the members here, to avoid possible cyclic-reference problem
                                If ServerType = OlapServerType.ORACLE Then
                                    lMember = New Member(Cube.LevelFromUniqueName(lAdomdMember.LevelName))
                                    lMember.UniqueName = lAdomdMember.UniqueName
                                Else
                                    lMember = New Member(Cube.LevelFromUniqueName(lAdomdMember.LevelName), lAdomdMember)
                                End If
                                lMember.OlapType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapType.Member

                                lMember.Name = lAdomdMember.Name
                                lMember.UniqueName = lAdomdMember.UniqueName
                                lMember.MemberCaption = lAdomdMember.Caption
                                lMember.MemberChildrenCardinality = lAdomdMember.ChildCount


                                If lMember.UniqueName.Equals(Heirarchy.DefaultMember) Then
                                    lMember.MemberDefault = True
                                Else
                                    lMember.MemberDefault = False
                                End If
                                ' The comparison with the measures level is made in upper case.
                                ' Properties are read only from members that actually returned
                                ' some.
                                If Not lAdomdMember.MemberProperties Is Nothing AndAlso lAdomdMember.MemberProperties.Count > 0 AndAlso Not UniqueName.ToUpper = ("[Measures].[MeasuresLevel]").ToUpper Then
                                    For Each lMemberProperty In lAdomdMember.MemberProperties
                                        ' Only properties whose unique name the next level knows
                                        ' are copied. These are the names requested in the
                                        ' DIMENSION PROPERTIES list.
                                        If ParentLevel.NextLevel.LevelProperties.Count > 0 AndAlso ParentLevel.NextLevel.LevelProperties.ItemByUniqueName(lMemberProperty.UniqueName) IsNot Nothing Then


                                            lCustomMemberProperty = New MemberProperty(lMember)
                                            lCustomMemberProperty.Name = lMemberProperty.Name
                                            lCustomMemberProperty.UniqueName = lMemberProperty.UniqueName
                                            If lMemberProperty.Value IsNot Nothing Then
                                                lCustomMemberProperty.Value = lMemberProperty.Value
                                            End If
                                            lMember.AddCustomMemberProperty(lCustomMemberProperty)
                                        End If
                                    Next
                                End If

                                mvarChildren.Add(lMember)

                            Next
                        End If
                    Next
                End If
            End If

        Catch ex As Exception
            ' A failure anywhere in the query or copy empties the collection. The callers then
            ' move on to their next source instead of keeping a partial list.
            mvarChildren.Clear()
        Finally
        End Try
    End Sub
#End Region
#End Region
#End Region
End Class
