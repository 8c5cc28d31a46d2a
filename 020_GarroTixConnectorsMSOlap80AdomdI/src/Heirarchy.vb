' Models one hierarchy of a cube dimension for the OLAP connector. It holds the hierarchy's
' metadata, navigation to its parent dimension, cube, database, server and client, and its levels.
' Levels are filled lazily on the first read of Levels: first from the ADOMD.NET cube metadata of
' the database's active connection, and, if that yields none, from the levels schema rowset; both
' paths build Level objects and ask each one to load its member properties. Local calculated
' members and sets are kept in memory and mirrored in the client's registered-server tree, which
' every create, edit and remove updates first. Tooltips come from localized resources whose
' culture follows the main form's selected language, and named sets are grouped by display folder
' on demand.
#Region " Imports directives "

Imports GarroTix.Connectors.MSOlap80.Constants
Imports Microsoft.AnalysisServices.AdomdClient

#End Region

''' <summary>
''' A Heirarchy object represents a heirarchy of a dimension defined in a cube.
''' </summary>
Public Class Heirarchy
    Inherits BaseOlapElement
    Implements IHierarchy
    Implements ILocalization

#Region " Constructors "

    ''' <summary>
    ''' You can create a NEW heirarchy HOWEVER it will NOT
    ''' be put into the Heirarchies collection of the parent dimension.
    ''' </summary>
    Public Sub New(ByRef MyDimension As Dimension)
        ' Every field gets a known starting value here. The -1 values for cardinality, structure,
        ' unique settings and ordinal mark them as not yet read, and HierarchyStructure maps any
        ' negative structure to FullyBalanced. The dimension's unique name, type, visibility and
        ' sharing are copied at this moment, so later changes on the dimension do not reach these
        ' fields. Levels starts as an empty collection owned by this hierarchy, and that empty
        ' state is what makes the Levels getter load from the server on first access.
        MyBase.New()
        ' The parent reference is set only here. Cube, Database, Server, Client and the sibling
        ' navigation all read through it, and a Nothing dimension already fails at the UniqueName
        ' read below.
        mvarDimension = MyDimension
        mvarOlapType = OlapType.Hierarchy
        mvarDimensionUniqueName = MyDimension.UniqueName
        mvarDescription = String.Empty
        Caption = String.Empty
        mvarDefaultMember = String.Empty
        mvarAllMember = String.Empty
        mvarDimensionType = MyDimension.Type
        mvarCardinality = -1
        mvarStructure = -1
        mvarIsVirtual = False
        mvarIsReadWrite = False
        mvarDimensionUniqueSettings = -1
        mvarDimensionMasterUniqueName = String.Empty
        mvarDimensionIsVisible = MyDimension.IsVisible
        mvarOrdinal = -1
        mvarDimensionIsShared = MyDimension.IsShared
        mvarDisplayFolder = String.Empty
        mvarHierarchyOrigin = HierarchyOriginEnum.User
        mvarAdomdHierarchy = Nothing
        mvarHierarchyGroup = Nothing
        mvarMember = Nothing
        mvarIsVisble = True
        mvarHierarchyAllLevelsString = ""
        mvarLevels = New Levels(Me)
        mvarLevelsMenuNode = Nothing
    End Sub

    ''' <summary>
    ''' Here we use this constructor mainly to create heirarchyes programmatically
    ''' </summary>
    Public Sub New(ByRef MyDimension As Dimension, _
                    ByVal MyName As String, _
                    ByVal MyUniqueName As String)
        ' Runs the full default initialization first and then sets the two names. Name and
        ' UniqueName are therefore the only values that differ from a hierarchy built with the
        ' one-argument constructor.
        Me.New(MyDimension)
        mvarName = MyName
        mvarUniqueName = MyUniqueName
    End Sub

    ''' <summary>
    ''' Builds a new hierarchy under the argument's dimension and copies its metadata field by
    ''' field; the instance this is called on is not read. HierarchyGroup, LevelsMenuNode and the
    ''' PivotTableElements dictionary are reference values that are assigned rather than copied, so
    ''' the clone and the source share those objects and a change made through one is seen by the
    ''' other. Levels and local calculated collections are not copied; the clone's Levels getter
    ''' loads its own levels on first read.
    ''' </summary>
    Public Function Clone(ByRef MyHierarchy As Heirarchy) As Heirarchy

        Dim oHeirarchy As New Heirarchy(MyHierarchy.Dimension)
        oHeirarchy.UniqueName = MyHierarchy.UniqueName
        oHeirarchy.Description = MyHierarchy.Description
        oHeirarchy.Caption = MyHierarchy.Caption
        oHeirarchy.DefaultMember = MyHierarchy.DefaultMember
        oHeirarchy.AllMember = MyHierarchy.AllMember
        oHeirarchy.DimensionType = MyHierarchy.DimensionType
        oHeirarchy.Cardinality = MyHierarchy.Cardinality
        oHeirarchy.IsReadWrite = MyHierarchy.IsReadWrite
        oHeirarchy.IsVirtual = MyHierarchy.IsVirtual
        oHeirarchy.Structure = MyHierarchy.Structure
        oHeirarchy.DimensionUniqueSettings = MyHierarchy.DimensionUniqueSettings
        oHeirarchy.IsIncluded = MyHierarchy.IsIncluded
        oHeirarchy.DimensionMasterUniqueName = MyHierarchy.DimensionMasterUniqueName
        oHeirarchy.DimensionIsVisible = MyHierarchy.DimensionIsVisible
        oHeirarchy.DimensionIsShared = MyHierarchy.DimensionIsShared
        oHeirarchy.Ordinal = MyHierarchy.Ordinal
        oHeirarchy.DisplayFolder = MyHierarchy.DisplayFolder
        oHeirarchy.HierarchyOrigin = MyHierarchy.HierarchyOrigin
        oHeirarchy.IsVisble = MyHierarchy.IsVisble
        oHeirarchy.HierarchyGroup = MyHierarchy.HierarchyGroup
        oHeirarchy.HierarchyAllLevelsString = MyHierarchy.HierarchyAllLevelsString
        oHeirarchy.LevelsMenuNode = MyHierarchy.LevelsMenuNode
        oHeirarchy.PivotTableString = MyHierarchy.PivotTableString
        oHeirarchy.PivotTableElements = MyHierarchy.PivotTableElements

        Return oHeirarchy

    End Function

#End Region

#Region " Heirarchy Reordering Code "
    ''' <summary>
    ''' Starts True for every new hierarchy. Only the setter changes it, and Clone carries the value
    ''' across.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    Public Property IsIncluded() As Boolean
        Get
            Return mvarIncluded
        End Get
        Set(ByVal value As Boolean)
            mvarIncluded = value
        End Set
    End Property
    ''' <summary>
    ''' Overrides the base element's hierarchy accessor, so code holding any BaseOlapElement can
    ''' reach the owning hierarchy; for a hierarchy that owner is the object itself.
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy() As Heirarchy
        Get
            Return Me
        End Get
    End Property
    ''' <summary>
    ''' Menu item holding this hierarchy's level entries. It is set from outside and shared by
    ''' reference with clones.
    ''' </summary>
    Dim mvarLevelsMenuNode As System.Windows.Forms.ToolStripMenuItem
    Private mvarParentLevelsMenuNode As System.Windows.Forms.ToolStripMenuItem
    Public Property LevelsMenuNode() As System.Windows.Forms.ToolStripMenuItem
        Get
            Return mvarLevelsMenuNode
        End Get
        Set(ByVal value As System.Windows.Forms.ToolStripMenuItem)
            mvarLevelsMenuNode = value
        End Set
    End Property
    ''' <summary>
    ''' The ADOMD level extraction fills this with each level's unique name joined by " || ", in the
    ''' order the levels were added. The schema-rowset path leaves it unchanged.
    ''' </summary>
    Dim mvarHierarchyAllLevelsString As String
    Public Property HierarchyAllLevelsString() As String
        Get
            Return mvarHierarchyAllLevelsString
        End Get
        Set(ByVal value As String)
            mvarHierarchyAllLevelsString = value
        End Set
    End Property

    ''' <summary>
    ''' Starts True from the constructor. It is kept apart from DimensionIsVisible, which is copied
    ''' from the dimension.
    ''' </summary>
    Dim mvarIsVisble As Boolean
    Public Property IsVisble() As Boolean
        Get
            Return mvarIsVisble
        End Get
        Set(ByVal value As Boolean)
            mvarIsVisble = value
        End Set
    End Property

    ''' <summary>
    ''' Read live from the server on each call. The level loaders and ShortTooltip use it to decide
    ''' which server-specific columns or tooltip lines apply.
    ''' </summary>
    Public Overloads ReadOnly Property ServerType() As OlapServerType
        Get
            Return Server.ServerType
        End Get
    End Property


    ''' <summary>
    ''' Lazy loader. The collection is returned as is when the database name starts with "*" or when
    ''' it already holds levels, so the server is queried only while it is empty. Otherwise it first
    ''' looks the hierarchy up in the active connection's ADOMD.NET cube metadata and extracts
    ''' levels from there; if that leaves the collection empty, it falls back to the schema rowset.
    ''' Every error is swallowed, so a failed load returns an empty collection and the next read
    ''' tries again.
    ''' </summary>
    Public Overloads ReadOnly Property Levels() As Levels
        Get
            If mvarLevels Is Nothing Then
                mvarLevels = New Levels(Me)
            End If
            ' A database name starting with "*" never triggers a server load. Its levels are
            ' whatever the collection already holds, possibly none.
            If Database.Name.StartsWith("*") Then
                Return mvarLevels
            End If
            If mvarLevels.Count > 0 Then
                Return mvarLevels
            End If
            Try

                ' Walks cube, dimension and hierarchy by name in the ADOMD.NET metadata. Each step
                ' checks for Nothing or an empty collection, so a missing piece ends this path
                ' quietly and lets the schema-rowset fallback below run.
                If Not Database.ActiveConnection Is Nothing Then
                    Dim oCube As CubeDef
                    oCube = Database.ActiveConnection.Cubes(Cube.Name)

                    If Not oCube Is Nothing Then
                        If Not oCube.Dimensions Is Nothing Then
                            If oCube.Dimensions.Count > 0 Then
                                Dim oDimension As Microsoft.AnalysisServices.AdomdClient.Dimension
                                oDimension = oCube.Dimensions(Dimension.Name)

                                If Not oDimension Is Nothing Then
                                    If Not oDimension.Hierarchies Is Nothing Then
                                        If oDimension.Hierarchies.Count > 0 Then
                                            Dim oHeirarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy

                                            Try
                                                ' The lookup key is Name, or Caption when Name is
                                                ' empty. If the lookup by Name throws, it is retried
                                                ' by Caption; for example, a hierarchy whose Name is
                                                ' empty and whose Caption is "Fiscal" is looked up
                                                ' as "Fiscal".
                                                If String.IsNullOrEmpty(Name) Then
                                                    oHeirarchy = oDimension.Hierarchies(Caption)
                                                Else
                                                    oHeirarchy = oDimension.Hierarchies(Name)
                                                End If
                                            Catch ex As Exception
                                                oHeirarchy = oDimension.Hierarchies(Caption)
                                            End Try

                                            If Not oHeirarchy Is Nothing Then
                                                If Not oHeirarchy.Levels Is Nothing Then
                                                    If oHeirarchy.Levels.Count > 0 Then
                                                        ExtractLevels(oHeirarchy)
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            Catch exc As Exception
            End Try
            ' Reached when the ADOMD path found nothing or failed. The schema-rowset loader
            ' appends to the collection without checking it, so it is called only while the
            ' collection is still empty.
            If mvarLevels.Count > 0 Then
                Return mvarLevels
            End If
            Try
                ExtractLevels()
            Catch exc As Exception

            End Try
            Return mvarLevels
        End Get
    End Property

    ''' <summary>
    ''' Group this hierarchy belongs to. It is assigned from outside and shared by reference with
    ''' clones.
    ''' </summary>
    Private mvarHierarchyGroup As HierarchyGroup

    Public Property HierarchyGroup() As HierarchyGroup
        Get
            Return mvarHierarchyGroup
        End Get
        Set(ByVal Value As HierarchyGroup)
            mvarHierarchyGroup = Value
        End Set
    End Property


    ''' <summary>
    ''' Siblings come from the parent dimension's Heirarchies collection. This returns whatever sits
    ''' at index 0, which may be this hierarchy itself.
    ''' </summary>
    Public ReadOnly Property FirstHeirarchy() As Heirarchy
        Get
            Return Dimension.Heirarchies(0)
        End Get
    End Property

    ''' <summary>
    ''' Finds this instance by reference identity, not by name, and returns the entry before it.
    ''' With siblings A, B, C, it returns A from B; from A, or from a hierarchy never added to the
    ''' collection, it returns Nothing.
    ''' </summary>
    Public ReadOnly Property PreviousHeirarchy() As Heirarchy
        Get
            Dim i As Int32
            For i = 0 To Dimension.Heirarchies.Count - 1
                If Dimension.Heirarchies.Item(i) Is Me Then
                    If i > 0 Then
                        Return Dimension.Heirarchies.Item(i - 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Uses the same identity scan as PreviousHeirarchy but returns the entry after this one. From
    ''' B in A, B, C it returns C, and from C it returns Nothing.
    ''' </summary>
    Public ReadOnly Property NextHeirarchy() As Heirarchy
        Get
            Dim i As Int32
            For i = 0 To Dimension.Heirarchies.Count - 1
                If Dimension.Heirarchies.Item(i) Is Me Then
                    If i < Dimension.Heirarchies.Count - 1 Then
                        Return Dimension.Heirarchies.Item(i + 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the entry at Count - 1 of the parent dimension's collection, which may be this
    ''' hierarchy itself.
    ''' </summary>
    Public ReadOnly Property LastHeirarchy() As Heirarchy
        Get
            Return Dimension.Heirarchies.Item(Dimension.Heirarchies.Count - 1)
        End Get
    End Property

#End Region

#Region " Parent objects "

    ''' <summary>
    ''' Set once by the constructor and never reassigned. Cube, Database, Server and Client below
    ''' are all read through it, so they reflect the dimension's current parents.
    ''' </summary>
    Private mvarDimension As Dimension

    Public ReadOnly Property Dimension() As Dimension
        Get
            Return mvarDimension
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarDimension.Cube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarDimension.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarDimension.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarDimension.Client
        End Get
    End Property

#End Region

#Region " Properties "

    ''' <summary>
    ''' The constructor sets this to OlapType.Hierarchy; the setter lets callers change it.
    ''' </summary>
    Private mvarOlapType As OlapType
    Public Overloads Property OlapType() As OlapType
        Get
            Return mvarOlapType
        End Get
        Set(ByVal Value As OlapType)
            mvarOlapType = Value
        End Set
    End Property

    Private mvarDimensionUniqueName As String
    ''' <summary>
    ''' Reads the dimension's unique name live on each call, not the copy stored by the constructor.
    ''' It therefore follows the parent dimension if that name changes.
    ''' </summary>
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return Dimension.UniqueName
        End Get
    End Property

    Private mvarDescription As String
    Public Overloads Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 and is set only from outside this class.
    ''' </summary>
    Private mvarMemberPropertiesCount As Int32 = 0
    Public Property MemberPropertiesCount() As Int32
        Get
            Return mvarMemberPropertiesCount
        End Get
        Set(ByVal Value As Int32)
            mvarMemberPropertiesCount = Value
        End Set
    End Property

    Private mvarDefaultMember As String
    ''' <summary>
    ''' A Nothing value is turned into an empty string on read and stored that way, so this getter
    ''' never returns Nothing.
    ''' </summary>
    Public Property DefaultMember() As String
        Get
            If mvarDefaultMember Is Nothing Then
                mvarDefaultMember = ""
            End If
            Return mvarDefaultMember
        End Get
        Set(ByVal Value As String)
            mvarDefaultMember = Value
        End Set
    End Property

    Private mvarMember As Member
    ''' <summary>
    ''' Return the Effctive Member of the heirarchy
    ''' </summary>
    Public ReadOnly Property Member() As Member
        Get
            ' Resolves the default member's unique name through the cube on first use and caches
            ' the result. A null or empty DefaultMember gives Nothing and is not cached, and a
            ' cube lookup that yields Nothing is not cached either, so the next read asks again.
            ' Once filled, the cache is kept, so setting DefaultMember afterwards does not change
            ' what this returns.
            If Not mvarMember Is Nothing Then
                Return mvarMember
            End If
            If mvarDefaultMember Is Nothing Then
                Return Nothing
            Else
                If mvarDefaultMember = "" Then
                    Return Nothing
                Else
                    mvarMember = [Cube].MemberFromUniqueName(mvarDefaultMember)
                    Return mvarMember
                End If
            End If
        End Get
    End Property

    Private mvarDisplayFolder As String
    Public Property DisplayFolder() As String
        Get
            Return mvarDisplayFolder
        End Get
        Set(ByVal Value As String)
            mvarDisplayFolder = Value
        End Set
    End Property 'DisplayFolder As String

    Private mvarHierarchyOrigin As HierarchyOriginEnum
    Public Property HierarchyOrigin() As HierarchyOriginEnum
        Get
            Return mvarHierarchyOrigin
        End Get
        Set(ByVal Value As HierarchyOriginEnum)
            mvarHierarchyOrigin = Value
        End Set
    End Property 'HierarchyOrigin As HierarchyOriginEnum

    Private mvarAllMember As String
    Public Property AllMember() As String
        Get
            Return mvarAllMember
        End Get
        Set(ByVal Value As String)
            mvarAllMember = Value
        End Set
    End Property 'AllMember As String

    Private mvarDimensionType As DimensionTypeEnum
    Public Property DimensionType() As DimensionTypeEnum
        Get
            Return mvarDimensionType
        End Get
        Set(ByVal Value As DimensionTypeEnum)
            mvarDimensionType = Value
        End Set
    End Property 'DimensionType As DimensionTypeEnum

    Private mvarCardinality As Int32
    ''' <summary>
    ''' Stays at -1 until it is set from outside; nothing in this class computes it.
    ''' </summary>
    Public Property Cardinality() As Int32
        Get
            Return mvarCardinality
        End Get
        Set(ByVal Value As Int32)
            mvarCardinality = Value
        End Set
    End Property 'Cardinality As Int32

    Private mvarStructure As Int32
    ''' <summary>
    ''' Raw structure code. HierarchyStructure maps 0 to 3 onto its enum, so values outside that
    ''' range, including the -1 default, read as FullyBalanced there.
    ''' </summary>
    Public Property [Structure]() As Int32
        Get
            Return mvarStructure
        End Get
        Set(ByVal Value As Int32)
            mvarStructure = Value
        End Set
    End Property 'Structure As Int32

    Private mvarIsVirtual As Boolean
    Public Property IsVirtual() As Boolean
        Get
            Return mvarIsVirtual
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVirtual = Value
        End Set
    End Property

    ''' <summary>
    ''' Pivot table text for this hierarchy. It starts as an empty string rather than Nothing, and
    ''' Clone copies it across.
    ''' </summary>
    Private mvarPivotTableString As String = ""

    Public Property PivotTableString() As String
        Get
            Return mvarPivotTableString
        End Get
        Set(ByVal value As String)
            mvarPivotTableString = value
        End Set
    End Property

    ''' <summary>
    ''' Nested map whose outer key leads to an inner key/value map. It starts empty, not Nothing,
    ''' and Clone shares the same dictionary object rather than copying it.
    ''' </summary>
    Private mvarPivotTableElements As New Dictionary(Of String, Dictionary(Of String, String))

    Public Property PivotTableElements() As Dictionary(Of String, Dictionary(Of String, String))
        Get
            Return mvarPivotTableElements
        End Get
        Set(ByVal value As Dictionary(Of String, Dictionary(Of String, String)))
            mvarPivotTableElements = value
        End Set
    End Property

    Private mvarIsReadWrite As Boolean
    Public Property IsReadWrite() As Boolean
        Get
            Return mvarIsReadWrite
        End Get
        Set(ByVal Value As Boolean)
            mvarIsReadWrite = Value
        End Set
    End Property

    Private mvarDimensionUniqueSettings As Int32
    Public Property DimensionUniqueSettings() As Int32
        Get
            Return mvarDimensionUniqueSettings
        End Get
        Set(ByVal Value As Int32)
            mvarDimensionUniqueSettings = Value
        End Set
    End Property 'DimensionUniqueSettings As Int32

    Private mvarDimensionMasterUniqueName As String
    Public Property DimensionMasterUniqueName() As String
        Get
            Return mvarDimensionMasterUniqueName
        End Get
        Set(ByVal Value As String)
            mvarDimensionMasterUniqueName = Value
        End Set
    End Property 'DimensionMasterUniqueName As String

    Private mvarDimensionIsVisible As Boolean
    Public Property DimensionIsVisible() As Boolean
        Get
            Return mvarDimensionIsVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarDimensionIsVisible = Value
        End Set
    End Property 'DimensionIsVisible As Boolean

    Private mvarOrdinal As Int32
    Public Property Ordinal() As Int32
        Get
            Return mvarOrdinal
        End Get
        Set(ByVal Value As Int32)
            mvarOrdinal = Value
        End Set
    End Property 'Ordinal As Int32

    ''' <summary>
    ''' Starts as an empty string and is set only from outside.
    ''' </summary>
    Private mvarUniqueNameDrillThrough As String = ""
    Public Property UniqueNameDrillThrough() As String
        Get
            Return mvarUniqueNameDrillThrough
        End Get
        Set(ByVal Value As String)
            mvarUniqueNameDrillThrough = Value
        End Set
    End Property

    Private mvarDimensionIsShared As Boolean
    Public Property DimensionIsShared() As Boolean
        Get
            Return mvarDimensionIsShared
        End Get
        Set(ByVal Value As Boolean)
            mvarDimensionIsShared = Value
        End Set
    End Property 'DimensionIsShared As Boolean


    ''' <summary>
    ''' This flag and IsTimeHierarchy are taken from the parent dimension, not from the hierarchy's
    ''' own metadata.
    ''' </summary>
    Public ReadOnly Property IsMeasureHierarchy() As Boolean
        Get
            Return Dimension.IsMeasureDimension
        End Get
    End Property

    Public ReadOnly Property IsTimeHierarchy() As Boolean
        Get
            Return Dimension.IsTimeDimension
        End Get
    End Property

    ''' <summary>
    ''' False when the hierarchy has the same unique name as its dimension: dimension "[Time]" with
    ''' hierarchy "[Time]" gives False, while hierarchy "[Time].[Fiscal]" gives True.
    ''' </summary>
    Public ReadOnly Property IsTrueHierarchy() As Boolean
        Get
            Return Not Dimension.UniqueName = UniqueName
        End Get
    End Property

    ''' <summary>
    ''' The ParentChild, User and Attribute origins are tested separately. A new hierarchy starts as
    ''' User, so IsUserHierarchy is True until HierarchyOrigin is set.
    ''' </summary>
    Public ReadOnly Property IsParentChildHierarchy() As Boolean
        Get
            Return HierarchyOrigin = HierarchyOriginEnum.ParentChild
        End Get
    End Property

    Public ReadOnly Property IsUserHierarchy() As Boolean
        Get
            Return HierarchyOrigin = HierarchyOriginEnum.User
        End Get
    End Property

    ''' <summary>
    ''' Display name. When Name equals UniqueName, the Caption is used; if the caption is empty, the
    ''' name with all square brackets stripped is used instead, so "[Product]" becomes "Product".
    ''' Otherwise Name is returned as is, as with "Fiscal" whose unique name is "[Time].[Fiscal]".
    ''' The Equals calls mean Name and Caption are read as non-Nothing strings here.
    ''' </summary>
    Public ReadOnly Property HiearchyName() As String
        Get
            Dim sName As String = ""
            If Name.Equals(UniqueName) Then
                If Not Caption.Equals("") Then
                    sName = Caption
                Else
                    sName = Replace(Name, "[", "")
                    sName = Replace(sName, "]", "")
                End If
            Else
                sName = Name
            End If
            Return sName
        End Get
    End Property

    Public ReadOnly Property IsAttributeHierarchy() As Boolean
        Get
            If HierarchyOrigin = HierarchyOriginEnum.Attribute Then
                Return True
            Else
                Return False
            End If
        End Get
    End Property
#End Region

#Region " ADOMD Defintions "

    ''' <summary>
    ''' The ADOMD.NET hierarchy this object was loaded from. It is set either through
    ''' SetAdomdDefinition or by the level extraction once the source is known to have levels.
    ''' </summary>
    Private mvarAdomdHierarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy

    Friend Sub SetAdomdDefinition(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Hierarchy)
        mvarAdomdHierarchy = MyAdomdObject
    End Sub

    ''' <summary>
    ''' Essbase variant of the ADOMD level extraction. It does nothing when the source hierarchy is
    ''' missing or has no levels, or when this hierarchy already has levels, which keeps repeated
    ''' calls from adding duplicates. Levels are read from the last index down to 0, so the
    ''' collection and HierarchyAllLevelsString list them in the reverse of the ADOMD order: source
    ''' levels L0, L1, L2 are added as L2, L1, L0. Unlike the non-Essbase path, cardinality is not
    ''' raised to at least 1.
    ''' </summary>
    Private Sub ExtractLevels_Essbase(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Hierarchy)

        Dim sHierarchyLevels As String = ""

        If mvarLevels Is Nothing Then
            mvarLevels = New Levels(Me)
        End If
        If MyAdomdObject Is Nothing Then

            Exit Sub
        Else
            If MyAdomdObject.Levels Is Nothing Then

                Exit Sub
            Else

                If MyAdomdObject.Levels.Count <= 0 Then

                    Exit Sub
                Else

                    ' The source is stored before the already-loaded check. A call on a hierarchy
                    ' that already has levels still updates the stored ADOMD object.
                    mvarAdomdHierarchy = MyAdomdObject
                    If mvarLevels.Count > 0 Then

                        Exit Sub
                    End If

                    Dim oAdomdLevel As Microsoft.AnalysisServices.AdomdClient.Level
                    Dim oLevel As Level
                    For i As Int32 = MyAdomdObject.Levels.Count - 1 To 0 Step -1
                        oAdomdLevel = MyAdomdObject.Levels(i)
                        oLevel = New Level(Me)

                        ' Each level is built in its own Try, so a level that throws is left out
                        ' and the loop carries on with the next one.
                        Try

                            oLevel.Description = oAdomdLevel.Description

                            oLevel.Name = oAdomdLevel.Name
                            oLevel.UniqueName = oAdomdLevel.UniqueName

                            oLevel.Caption = oAdomdLevel.Caption

                            oLevel.Depth = oAdomdLevel.LevelNumber

                            oLevel.LevelType = oAdomdLevel.LevelType

                            ' Each unique name is followed by the four-character separator " || ";
                            ' the last one is cut off after the loop.
                            sHierarchyLevels = sHierarchyLevels & oAdomdLevel.UniqueName & " || "

                            If Not oAdomdLevel.Properties Is Nothing Then
                                If oAdomdLevel.Properties.Count > 0 Then
                                    ' SubType takes the raw LEVEL_TYPE property value, while
                                    ' LevelType above takes the typed ADOMD property.
                                    oLevel.SubType = oAdomdLevel.Properties("LEVEL_TYPE").Value

                                    Dim oProperty As Microsoft.AnalysisServices.AdomdClient.Property
                                    ' Only LEVEL_NUMBER, LEVEL_CARDINALITY and
                                    ' LEVEL_ATTRIBUTE_HIERARCHY_NAME change the level. The other
                                    ' listed names are matched and ignored, as is any name not
                                    ' listed. DBNull values are skipped, so the level keeps its
                                    ' defaults.
                                    For Each oProperty In oAdomdLevel.Properties
                                        Select Case oProperty.Name
                                            Case "CATALOG_NAME"
                                            Case "SCHEMA_NAME"
                                            Case "CUBE_NAME"
                                            Case "DIMENSION_UNIQUE_NAME"
                                            Case "HIERARCHY_UNIQUE_NAME"
                                            Case "LEVEL_NAME"
                                            Case "LEVEL_UNIQUE_NAME"
                                            Case "LEVEL_GUID"
                                            Case "LEVEL_CAPTION"
                                            Case "LEVEL_NUMBER"
                                                If Not IsDBNull(oAdomdLevel.Properties("LEVEL_NUMBER").Value) Then
                                                    oLevel.Number = oAdomdLevel.Properties("LEVEL_NUMBER").Value
                                                End If
                                            Case "LEVEL_CARDINALITY"
                                                If Not IsDBNull(oAdomdLevel.Properties("LEVEL_CARDINALITY").Value) Then
                                                    oLevel.Cardinality = Convert.ToInt32(oAdomdLevel.Properties("LEVEL_CARDINALITY").Value)
                                                End If
                                            Case "LEVEL_TYPE"
                                            Case "DESCRIPTION"
                                            Case "CUSTOM_ROLLUP_SETTINGS"
                                            Case "LEVEL_UNIQUE_SETTINGS"
                                            Case "LEVEL_IS_VISIBLE"
                                            Case "LEVEL_ORDERING_PROPERTY"
                                            Case "LEVEL_DB_TYPE"
                                            Case "LEVEL_MASTER_UNIQUE_NAME"
                                            Case "LEVEL_NAME_SQL_COLUMN_NAME"
                                            Case "LEVEL_KEY_SQL_COLUMN_NAME"
                                            Case "LEVEL_UNIQUE_NAME_SQL_COLUMN_NAME"
                                            Case "LEVEL_ATTRIBUTE_HIERARCHY_NAME"
                                                ' The attribute hierarchy name is taken only when
                                                ' the server type is MSOLAPServer_2005 and the value
                                                ' is neither Nothing nor DBNull.
                                                If ServerType = OlapServerType.MSOLAPServer_2005 Then
                                                    If Not oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value Is Nothing Then
                                                        If Not IsDBNull(oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value) Then
                                                            oLevel.AttributeHeirarchyName = oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value
                                                        End If
                                                    End If
                                                End If
                                            Case "LEVEL_KEY_CARDINALITY"
                                            Case "LEVEL_ORIGIN"
                                        End Select

                                    Next

                                End If
                            End If

                            ' The ADOMD level is attached before member properties are loaded. The
                            ' level is added to the collection only after both steps succeed.
                            oLevel.SetAdomdDefinition(oAdomdLevel)
                            oLevel.ExtractMemberProperties_From_Server_Cube()

                            mvarLevels.Add(oLevel)

                        Catch exc As Exception

                        End Try
                    Next

                    ' Drops the trailing " || ". For levels "[A].[L2]" and "[A].[L1]", the built
                    ' text "[A].[L2] || [A].[L1] || " becomes "[A].[L2] || [A].[L1]".
                    HierarchyAllLevelsString = sHierarchyLevels.Substring(0, sHierarchyLevels.Length - 4)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Schema-rowset loader, used when the ADOMD metadata path gives no levels. It queries the
    ''' levels schema of the active connection, restricted to this catalog, cube, dimension and
    ''' hierarchy, and turns each row into a Level. Rows are appended without clearing or checking
    ''' the collection first, so it is only run while the collection is empty, as the Levels getter
    ''' does. Any error ends the load silently, and the Finally block ensures the collection is not
    ''' Nothing afterwards.
    ''' </summary>
    Friend Sub ExtractLevels()
        Try
            ' Seven restrictions in the levels schema rowset order: catalog, schema, cube,
            ' dimension unique name, hierarchy unique name, level name and level unique name.
            ' Nothing leaves a restriction open, so every level of this hierarchy is returned.
            Dim arrname(6) As String
            arrname(0) = Database.Name
            arrname(1) = Nothing
            arrname(2) = Cube.Name
            arrname(3) = Dimension.UniqueName
            arrname(4) = UniqueName
            arrname(5) = Nothing
            arrname(6) = Nothing
            If mvarLevels Is Nothing Then
                mvarLevels = New Levels(Me)
            End If
            ' Without an active connection there is nothing to query, and the collection stays as
            ' it is.
            If Database.ActiveConnection Is Nothing Then

                Exit Sub
            Else

                Dim oDataTable As System.Data.DataTable = Database.ActiveConnection.GetSchemaDataSet(AdomdSchemaGuid.Levels, arrname).Tables(0)

                If Not oDataTable Is Nothing Then


                    If oDataTable.Rows Is Nothing Then

                        Exit Sub
                    Else
                        If oDataTable.Rows.Count <= 0 Then

                            Exit Sub
                        Else


                            ' A single Try wraps the whole method. An error on one row ends the
                            ' load and keeps only the levels added before it, whereas the ADOMD
                            ' path skips just the failing level.
                            For Each oRow As DataRow In oDataTable.Rows
                                Dim oLevel As New Level(Me)
                                ' Each column is checked for DBNull before use, so a missing value
                                ' leaves the level's default. LEVEL_NUMBER fills both Depth and
                                ' Number, and LEVEL_TYPE fills both LevelType and SubType.
                                If Not IsDBNull(oRow("LEVEL_NAME")) Then oLevel.Name = oRow("LEVEL_NAME")
                                If Not IsDBNull(oRow("LEVEL_UNIQUE_NAME")) Then oLevel.UniqueName = oRow("LEVEL_UNIQUE_NAME")
                                If Not IsDBNull(oRow("LEVEL_CAPTION")) Then oLevel.Caption = oRow("LEVEL_CAPTION")
                                If Not IsDBNull(oRow("LEVEL_NUMBER")) Then oLevel.Depth = oRow("LEVEL_NUMBER")
                                If Not IsDBNull(oRow("LEVEL_TYPE")) Then
                                    oLevel.LevelType = oRow("LEVEL_TYPE")
                                    oLevel.SubType = oRow("LEVEL_TYPE")
                                End If
                                If Not IsDBNull(oRow("LEVEL_NUMBER")) Then oLevel.Number = oRow("LEVEL_NUMBER")
                                If Not IsDBNull(oRow("LEVEL_CARDINALITY")) Then oLevel.Cardinality = Convert.ToInt32(oRow("LEVEL_CARDINALITY"))
                                ' MSOLAPServer_2000 and ORACLE server types are not asked for
                                ' LEVEL_ATTRIBUTE_HIERARCHY_NAME. Every other type reads it when
                                ' the value is neither DBNull nor Nothing.
                                If ServerType = OlapServerType.MSOLAPServer_2000 OrElse ServerType = OlapServerType.ORACLE Then
                                    ' No attribute Name for Office Web Components version 2000
                                Else
                                    If Not IsDBNull(oRow("LEVEL_ATTRIBUTE_HIERARCHY_NAME")) Then
                                        If Not oRow("LEVEL_ATTRIBUTE_HIERARCHY_NAME") Is Nothing Then
                                            oLevel.AttributeHeirarchyName = oRow("LEVEL_ATTRIBUTE_HIERARCHY_NAME")
                                        End If
                                    End If
                                End If
                                ' Unlike the ADOMD path, no ADOMD level is attached before member
                                ' properties are loaded, and cardinality is kept as read,
                                ' including 0.
                                oLevel.ExtractMemberProperties_From_Server_Cube()
                                mvarLevels.Add(oLevel)
                            Next
                        End If
                    End If
                End If


            End If
        Catch exc As Exception
        Finally
            ' Keeps mvarLevels from being Nothing after a load attempt, even when the query
            ' throws.
            If mvarLevels Is Nothing Then
                mvarLevels = New Levels(Me)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Entry point for loading levels from an ADOMD.NET hierarchy. Essbase servers go to the
    ''' reverse-order variant, and all others are handled here. The rules match the Essbase variant,
    ''' except that levels are added in ADOMD order and each level's cardinality is raised to at
    ''' least 1.
    ''' </summary>
    Friend Sub ExtractLevels(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Hierarchy)
        If Server.IsEssbase Then
            ExtractLevels_Essbase(MyAdomdObject)
        Else
            Dim sHierarchyLevels As String = ""


            If mvarLevels Is Nothing Then
                mvarLevels = New Levels(Me)
            End If

            If MyAdomdObject Is Nothing Then

                Exit Sub
            Else
                If MyAdomdObject.Levels Is Nothing Then

                    Exit Sub
                Else

                    If MyAdomdObject.Levels.Count <= 0 Then

                        Exit Sub
                    Else

                        mvarAdomdHierarchy = MyAdomdObject
                        If mvarLevels.Count > 0 Then

                            Exit Sub
                        End If

                        Dim oAdomdLevel As Microsoft.AnalysisServices.AdomdClient.Level
                        Dim oLevel As Level
                        ' Levels are taken in the source collection's own order, so the first
                        ' ADOMD level becomes the first entry both in the collection and in
                        ' HierarchyAllLevelsString.
                        For Each oAdomdLevel In MyAdomdObject.Levels
                            oLevel = New Level(Me)

                            Try

                                oLevel.Description = oAdomdLevel.Description

                                oLevel.Name = oAdomdLevel.Name
                                oLevel.UniqueName = oAdomdLevel.UniqueName

                                oLevel.Caption = oAdomdLevel.Caption

                                oLevel.Depth = oAdomdLevel.LevelNumber

                                oLevel.LevelType = oAdomdLevel.LevelType

                                sHierarchyLevels = sHierarchyLevels & oAdomdLevel.UniqueName & " || "

                                If Not oAdomdLevel.Properties Is Nothing Then
                                    If oAdomdLevel.Properties.Count > 0 Then
                                        oLevel.SubType = oAdomdLevel.Properties("LEVEL_TYPE").Value

                                        Dim oProperty As Microsoft.AnalysisServices.AdomdClient.Property
                                        For Each oProperty In oAdomdLevel.Properties
                                            Select Case oProperty.Name
                                                Case "CATALOG_NAME"
                                                Case "SCHEMA_NAME"
                                                Case "CUBE_NAME"
                                                Case "DIMENSION_UNIQUE_NAME"
                                                Case "HIERARCHY_UNIQUE_NAME"
                                                Case "LEVEL_NAME"
                                                Case "LEVEL_UNIQUE_NAME"
                                                Case "LEVEL_GUID"
                                                Case "LEVEL_CAPTION"
                                                Case "LEVEL_NUMBER"
                                                    If Not IsDBNull(oAdomdLevel.Properties("LEVEL_NUMBER").Value) Then
                                                        oLevel.Number = oAdomdLevel.Properties("LEVEL_NUMBER").Value
                                                    End If
                                                Case "LEVEL_CARDINALITY"
                                                    If Not IsDBNull(oAdomdLevel.Properties("LEVEL_CARDINALITY").Value) Then
                                                        oLevel.Cardinality = Convert.ToInt32(oAdomdLevel.Properties("LEVEL_CARDINALITY").Value)
                                                    End If
                                                Case "LEVEL_TYPE"
                                                Case "DESCRIPTION"
                                                Case "CUSTOM_ROLLUP_SETTINGS"
                                                Case "LEVEL_UNIQUE_SETTINGS"
                                                Case "LEVEL_IS_VISIBLE"
                                                Case "LEVEL_ORDERING_PROPERTY"
                                                Case "LEVEL_DB_TYPE"
                                                Case "LEVEL_MASTER_UNIQUE_NAME"
                                                Case "LEVEL_NAME_SQL_COLUMN_NAME"
                                                Case "LEVEL_KEY_SQL_COLUMN_NAME"
                                                Case "LEVEL_UNIQUE_NAME_SQL_COLUMN_NAME"
                                                Case "LEVEL_ATTRIBUTE_HIERARCHY_NAME"
                                                    If ServerType = OlapServerType.MSOLAPServer_2005 Then
                                                        If Not oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value Is Nothing Then
                                                            If Not IsDBNull(oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value) Then
                                                                oLevel.AttributeHeirarchyName = oAdomdLevel.Properties("LEVEL_ATTRIBUTE_HIERARCHY_NAME").Value
                                                            End If
                                                        End If
                                                    End If
                                                Case "LEVEL_KEY_CARDINALITY"
                                                Case "LEVEL_ORIGIN"
                                            End Select

                                        Next

                                    End If
                                End If

                                Try
                                    ' A cardinality of 0 or below, whether left at the level's
                                    ' default or read as such, is raised to 1. A LEVEL_CARDINALITY
                                    ' of 0 is stored as 1, while 250 stays 250.
                                    If oLevel.Cardinality <= 0 Then
                                        oLevel.Cardinality = 1
                                    End If
                                Catch exc As Exception

                                End Try

                                oLevel.SetAdomdDefinition(oAdomdLevel)
                                oLevel.ExtractMemberProperties_From_Server_Cube()

                                mvarLevels.Add(oLevel)

                            Catch exc As Exception

                            End Try
                        Next

                        ' Removes the last " || ": "[Time].[Year] || [Time].[Month] || " becomes
                        ' "[Time].[Year] || [Time].[Month]".
                        HierarchyAllLevelsString = sHierarchyLevels.Substring(0, sHierarchyLevels.Length - 4)
                    End If
                End If
            End If
        End If
    End Sub

#End Region

#Region " Specific Properties "


    ''' <summary>
    ''' Backing store for Levels. The constructor creates it, and every loader recreates it if it
    ''' finds it Nothing, so readers can expect it to be set.
    ''' </summary>
    Private mvarLevels As Levels


    ''' <summary>
    ''' Attempts to return  heirarchy structure for this Additive heirarchy
    ''' </summary>
    Public ReadOnly Property HierarchyStructure() As HierarchyStructureEnum
        Get
            ' Maps the raw structure code: 0 to FullyBalanced, 1 to RaggedBalanced, 2 to
            ' UnBalanced and 3 to Network. A negative code such as the -1 default, or any code
            ' above 3, falls through to FullyBalanced.
            If mvarStructure >= 0 Then
                Select Case mvarStructure
                    Case 0
                        Return HierarchyStructureEnum.FullyBalanced
                    Case 1
                        Return HierarchyStructureEnum.RaggedBalanced
                    Case 2
                        Return HierarchyStructureEnum.UnBalanced
                    Case 3
                        Return HierarchyStructureEnum.Network
                End Select
            End If
            Return HierarchyStructureEnum.FullyBalanced
        End Get
    End Property


#End Region

#Region " Localization "

    Public Sub ResetLocalization() Implements ILocalization.ResetLocalization
    End Sub

    ''' <summary>
    ''' Starts at the enum's zero value. The culture stays Nothing until the language first changes.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = 0
    Private mvarCulture As System.Globalization.CultureInfo
    Public Property SelectedLanguage() As Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As Constants.LanguageEnum)
            ' Acts only on a real change. For each listed language, a specific culture is created;
            ' any other language keeps the culture from before, which on first use is the one
            ' created just below.
            If Not mvarSelectedLanguage = Value Then
                mvarSelectedLanguage = Value
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select
            End If
        End Set
    End Property

    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            ' The language is read by reflection from the open form named FormMain, through its
            ' SelectedLanguage property. When it differs from this hierarchy's language, the
            ' resource culture is switched and the cached tooltip is cleared so it is rebuilt in
            ' the new language. If the form or the property is missing, the error is swallowed and
            ' the cached text is kept.
            Try
                Dim oFormMain As System.Windows.Forms.Form = System.Windows.Forms.Application.OpenForms("FormMain")
                Dim oProp As System.Reflection.PropertyInfo = oFormMain.GetType.GetProperty("SelectedLanguage")
                Dim oValue As Object = oProp.GetValue(oFormMain, Nothing)
                Dim oNewLanguage As LanguageEnum = DirectCast(oValue, LanguageEnum)
                If Not oNewLanguage = SelectedLanguage Then
                    SelectedLanguage = oNewLanguage
                    ' The culture is set on the shared resource class, so it affects every later
                    ' lookup through CubePlayerLocalization, not only this hierarchy's.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception

            End Try
            ' Built only when the cache is empty. The lines are Name, then Caption when it is set
            ' and differs from Name, then the dimension name, each on its own line.
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip = ""
                mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbNewLine
                If Not Caption = "" Then
                    If Not Caption.Equals(Name) Then
                        mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Caption & vbNewLine
                    End If
                End If
                mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DIMENSION & ": " & Me.Dimension.Name
                ' The origin line is added only for MSOLAPServer_2005. The origin words themselves
                ' are fixed English text, not resources.
                If ServerType = OlapServerType.MSOLAPServer_2005 Then
                    mvarShortTooltip &= vbNewLine
                    Select Case HierarchyOrigin
                        Case HierarchyOriginEnum.Attribute
                            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_ORIGIN & ": Attribute"
                        Case HierarchyOriginEnum.ParentChild
                            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_ORIGIN & ": ParentChild"
                        Case HierarchyOriginEnum.User
                            mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_ORIGIN & ": User"
                    End Select
                End If
                If Not Description = "" Then
                    mvarShortTooltip &= vbNewLine
                    mvarShortTooltip &= My.Resources.CubePlayerLocalization.Z00001_DESCRIPTION & vbNewLine & "-----------------" & vbNewLine
                    ' Descriptions over 500 characters are cut to their first 500 and followed by
                    ' "...". A 620-character description shows 500 characters plus the dots, and
                    ' one of exactly 500 is shown whole.
                    If Description.Length > 500 Then
                        mvarShortTooltip &= Description.Substring(0, System.Math.Min(500, Description.Length)) & "..."
                    Else
                        mvarShortTooltip &= Description
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then
            End If
            Return mvarLongTooltip
        End Get
    End Property

#End Region

#Region " Local Calculated Members "

    ''' <summary>
    ''' True only when the client's registry holds at least one registered member that is a valid
    ''' document, under this server's network name, database, cube, dimension and hierarchy name.
    ''' Each step of that path is looked up by name, and any Nothing or empty collection gives
    ''' False, as does any exception. Only the registry is checked; the in-memory collection is not
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property IsLocalCalculatedMembersAvailable() As Boolean
        Get
            Try
                If Client.RegisteredClient.RegisteredServers Is Nothing Then
                    Return False
                Else
                    If Client.RegisteredClient.RegisteredServers.Count <= 0 Then
                        Return False
                    Else
                        Dim oRegisteredServer As RegisteredServer = Client.RegisteredClient.RegisteredServers(Server.NetworkName)
                        If oRegisteredServer Is Nothing Then
                            Return False
                        Else
                            Dim oRegisteredDatabase As RegisteredDatabase = oRegisteredServer.RegisteredDatabases(Database.Name)
                            If oRegisteredDatabase Is Nothing Then
                                Return False
                            Else
                                Dim oRegisteredCube As RegisteredCube = oRegisteredDatabase.RegisteredCubes(Cube.Name)
                                If oRegisteredCube Is Nothing Then
                                    Return False
                                Else
                                    Dim oRegisteredDimension As RegisteredDimension = oRegisteredCube.RegisteredDimensions(Dimension.Name)
                                    If oRegisteredDimension Is Nothing Then
                                        Return False
                                    Else
                                        Dim oRegisteredHeirarchy As RegisteredHeirarchy = oRegisteredDimension.RegisteredHeirarchies(Name)
                                        If oRegisteredHeirarchy Is Nothing Then
                                            Return False
                                        Else
                                            If oRegisteredHeirarchy.RegisteredMembers Is Nothing Then
                                                Return False
                                            Else
                                                If oRegisteredHeirarchy.RegisteredMembers.Count <= 0 Then
                                                    Return False
                                                Else
                                                    Dim oRegisteredMember As RegisteredMember
                                                    For Each oRegisteredMember In oRegisteredHeirarchy.RegisteredMembers
                                                        If oRegisteredMember.IsValidDocument Then
                                                            Return True
                                                        End If 'If oRegisteredMember.IsValidDocument Then
                                                    Next
                                                End If 'If oRegisteredHeirarchy.RegisteredMembers.Count <=0 then
                                            End If 'If oRegisteredHeirarchy.RegisteredMembers Is nothing Then
                                        End If 'If oRegisteredHeirarchy Is Nothing Then
                                    End If 'If oRegisteredDimension Is Nothing Then
                                End If 'If oRegisteredCube Is nothing Then
                            End If 'If oRegisteredDatabase Is Nothing Then
                        End If ' If oRegisteredServer Is Nothing Then
                    End If ' If Client.RegisteredClient.RegisteredServers .count < =0 then
                End If 'If Client.RegisteredClient.RegisteredServers Is Nothing Then
            Catch ex As Exception

            End Try
            Return False
        End Get
    End Property


    ''' <summary>
    ''' Uses the same registry walk as IsLocalCalculatedMembersAvailable but ends at the hierarchy's
    ''' registered sets. It returns True when any of them is a valid document, and False on any
    ''' missing step, empty collection or error.
    ''' </summary>
    Public ReadOnly Property IsLocalCalculatedSetsAvailable() As Boolean
        Get
            Try
                If Client.RegisteredClient.RegisteredServers Is Nothing Then
                    Return False
                Else
                    If Client.RegisteredClient.RegisteredServers.Count <= 0 Then
                        Return False
                    Else
                        Dim oRegisteredServer As RegisteredServer = Client.RegisteredClient.RegisteredServers(Server.NetworkName)
                        If oRegisteredServer Is Nothing Then
                            Return False
                        Else
                            Dim oRegisteredDatabase As RegisteredDatabase = oRegisteredServer.RegisteredDatabases(Database.Name)
                            If oRegisteredDatabase Is Nothing Then
                                Return False
                            Else
                                Dim oRegisteredCube As RegisteredCube = oRegisteredDatabase.RegisteredCubes(Cube.Name)
                                If oRegisteredCube Is Nothing Then
                                    Return False
                                Else
                                    Dim oRegisteredDimension As RegisteredDimension = oRegisteredCube.RegisteredDimensions(Dimension.Name)
                                    If oRegisteredDimension Is Nothing Then
                                        Return False
                                    Else
                                        Dim oRegisteredHeirarchy As RegisteredHeirarchy = oRegisteredDimension.RegisteredHeirarchies(Name)
                                        If oRegisteredHeirarchy Is Nothing Then
                                            Return False
                                        Else
                                            If oRegisteredHeirarchy.RegisteredSets Is Nothing Then
                                                Return False
                                            Else
                                                If oRegisteredHeirarchy.RegisteredSets.Count <= 0 Then
                                                    Return False
                                                Else
                                                    Dim oRegisteredSet As RegisteredSet
                                                    For Each oRegisteredSet In oRegisteredHeirarchy.RegisteredSets
                                                        If oRegisteredSet.IsValidDocument Then
                                                            Return True
                                                        End If 'If oRegisteredSet.IsValidDocument Then
                                                    Next
                                                End If 'If oRegisteredHeirarchy.RegisteredSets.Count <=0 then
                                            End If 'If oRegisteredHeirarchy.RegisteredSets Is nothing Then
                                        End If 'If oRegisteredHeirarchy Is Nothing Then
                                    End If 'If oRegisteredDimension Is Nothing Then
                                End If 'If oRegisteredCube Is nothing Then
                            End If 'If oRegisteredDatabase Is Nothing Then
                        End If ' If oRegisteredServer Is Nothing Then
                    End If ' If Client.RegisteredClient.RegisteredServers .count < =0 then
                End If 'If Client.RegisteredClient.RegisteredServers Is Nothing Then
            Catch ex As Exception

            End Try
            Return False
        End Get
    End Property

    Private mvarLocalCalculatedMembers As LocalCalculatedMembers

    ''' <summary>
    ''' Created empty on first read. This property never loads from the registry;
    ''' GetLocalCalculatedMembers is what fills it.
    ''' </summary>
    Public ReadOnly Property LocalCalculatedMembers() As LocalCalculatedMembers
        Get
            If mvarLocalCalculatedMembers Is Nothing Then mvarLocalCalculatedMembers = New LocalCalculatedMembers(Me)
            Return mvarLocalCalculatedMembers
        End Get
    End Property

    Private mvarLocalCalculatedSets As LocalCalculatedSets

    Public ReadOnly Property LocalCalculatedSets() As LocalCalculatedSets
        Get
            ' Created empty on first read. GetLocalCalculatedSets is what fills it from the
            ' registry.
            If mvarLocalCalculatedSets Is Nothing Then mvarLocalCalculatedSets = New LocalCalculatedSets(Me)
            Return mvarLocalCalculatedSets
        End Get
    End Property

    ''' <summary>
    ''' Validates the new member and refuses a name already used by an in-memory member of this
    ''' hierarchy, ignoring case ("Profit" clashes with "PROFIT"), telling the user in a message
    ''' box. It then registers the member with the client, and adds it to the in-memory list only
    ''' after registration succeeds, so a failed registration leaves the list unchanged. Any
    ''' exception gives False.
    ''' </summary>
    Public Function CreateLocalCalculatedMember(ByRef MyLocalCalculatedMember As LocalCalculatedMember) As Boolean
        Try
            If Client Is Nothing Then Return False
            If MyLocalCalculatedMember.Name Is Nothing Then Return False
            If MyLocalCalculatedMember.Expression Is Nothing Then Return False
            If MyLocalCalculatedMember.ParentMember Is Nothing Then Return False
            If MyLocalCalculatedMember.ParentMember.Level Is Nothing Then Return False
            If MyLocalCalculatedMember.Name.Equals(String.Empty) Then Return False
            If MyLocalCalculatedMember.Expression.Equals(String.Empty) Then Return False

            ' Only members already in the in-memory list are compared. Registered members take
            ' part once GetLocalCalculatedMembers has loaded them.
            If Me.LocalCalculatedMembers.Count > 0 Then
                For i As Integer = 0 To Me.LocalCalculatedMembers.Count - 1
                    If Me.LocalCalculatedMembers.Item(i).Name.ToUpper.Equals(MyLocalCalculatedMember.Name.ToUpper) Then
                        MessageBox.Show("Local Calculated Member by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                Next
            End If

            If Client.RegisteredClient.RegisteredLocalCalculatedMember(MyLocalCalculatedMember) = True Then
                Me.LocalCalculatedMembers.Add(MyLocalCalculatedMember)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Validates the existing member and checks for a clash only when the new name differs from the
    ''' old one ignoring case, so renaming "Profit" to "profit" skips the check. The registry is
    ''' updated first; only on success are the member's expression, name, unique name and parent
    ''' changed in memory and its tooltip reset. A Nothing new name throws on ToUpper and ends in
    ''' False.
    ''' </summary>
    Public Function EditLocalCalculatedMember(ByRef MyLocalCalculatedMember As LocalCalculatedMember, ByVal MyNewParent As Member, ByVal MyNewName As String, ByVal MyNewExpression As String) As Boolean
        Try
            If Client Is Nothing Then Return False
            If MyLocalCalculatedMember.Name Is Nothing Then Return False
            If MyLocalCalculatedMember.Expression Is Nothing Then Return False
            If MyLocalCalculatedMember.ParentMember Is Nothing Then Return False
            If MyLocalCalculatedMember.ParentMember.Level Is Nothing Then Return False
            If MyLocalCalculatedMember.Name.Equals(String.Empty) Then Return False
            If MyLocalCalculatedMember.Expression.Equals(String.Empty) Then Return False

            If Not MyLocalCalculatedMember.Name.ToUpper.Equals(MyNewName.ToUpper) Then ' Check if the new name exists only if it differs from the current name
                If Me.LocalCalculatedMembers.Count > 0 Then
                    For i As Integer = 0 To Me.LocalCalculatedMembers.Count - 1
                        If Me.LocalCalculatedMembers.Item(i).Name.ToUpper.Equals(MyNewName.ToUpper) Then
                            MessageBox.Show("Local Calculated Member by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False
                        End If
                    Next
                End If
            End If

            If Client.RegisteredClient.EditLocalCalculatedMember(MyLocalCalculatedMember, MyNewParent, MyNewName, MyNewExpression) = True Then
                MyLocalCalculatedMember.Expression = MyNewExpression
                MyLocalCalculatedMember.Name = MyNewName
                ' The unique name is the hierarchy's unique name plus the bracketed member name:
                ' "[Time].[Fiscal]" and "Margin" give "[Time].[Fiscal].[Margin]".
                MyLocalCalculatedMember.UniqueName = UniqueName & ".[" & MyNewName & "]"
                MyLocalCalculatedMember.SetParent(MyNewParent)
                MyLocalCalculatedMember.ResetToolTip()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Follows the same flow as EditLocalCalculatedMember, for sets. The clash check runs only on a
    ''' real rename, the registry is updated first, and then the in-memory set is updated and its
    ''' tooltip reset.
    ''' </summary>
    Public Function EditLocalCalculatedSet(ByRef MyLocalCalculatedSet As LocalCalculatedSet, ByVal MyNewName As String, ByVal MyNewExpression As String) As Boolean
        Try
            If Client Is Nothing Then Return False
            If MyLocalCalculatedSet.Name Is Nothing Then Return False
            If MyLocalCalculatedSet.Expression Is Nothing Then Return False
            If MyLocalCalculatedSet.Name.Equals(String.Empty) Then Return False
            If MyLocalCalculatedSet.Expression.Equals(String.Empty) Then Return False

            If Not MyLocalCalculatedSet.Name.ToUpper.Equals(MyNewName.ToUpper) Then ' Check if the new name exists only if it differs from the current name
                If Me.LocalCalculatedSets.Count > 0 Then
                    For i As Integer = 0 To Me.LocalCalculatedSets.Count - 1
                        If Me.LocalCalculatedSets.Item(i).Name.ToUpper.Equals(MyNewName.ToUpper) Then
                            MessageBox.Show("Local Calculated Set by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                            Return False
                        End If
                    Next
                End If
            End If

            If Client.RegisteredClient.EditLocalCalculatedSet(MyLocalCalculatedSet, MyNewName, MyNewExpression) = True Then
                ' The stored expression is trimmed and wrapped in braces on separate lines, unless
                ' the trimmed text starts with "{" or ends with "{". For example,
                ' "[Time].[Year].Members" is stored as "{", the expression and "}" on three lines.
                If MyNewExpression.Trim.StartsWith("{") OrElse MyNewExpression.Trim.EndsWith("{") Then
                    MyLocalCalculatedSet.Expression = MyNewExpression.Trim()
                Else
                    MyLocalCalculatedSet.Expression = String.Concat("{" & vbNewLine & MyNewExpression.Trim & vbNewLine & "}")
                End If


                MyLocalCalculatedSet.Name = MyNewName
                ' A set's unique name is just its bracketed name, so "Top10" gives "[Top10]",
                ' without the hierarchy prefix that calculated members get.
                MyLocalCalculatedSet.UniqueName = "[" & MyNewName & "]"
                MyLocalCalculatedSet.ResetToolTip()
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Returns the in-memory list at once when it has entries. Otherwise it loads from the registry
    ''' under this server, database, cube, dimension and hierarchy name. Because an empty list
    ''' triggers the lookup, every call repeats it while nothing usable is registered.
    ''' </summary>
    Public Function GetLocalCalculatedMembers() As LocalCalculatedMembers
        If mvarLocalCalculatedMembers Is Nothing Then mvarLocalCalculatedMembers = New LocalCalculatedMembers(Me)
        If Not mvarLocalCalculatedMembers.Count <= 0 Then Return mvarLocalCalculatedMembers
        Try
            If Client.RegisteredClient.RegisteredServers Is Nothing Then Return mvarLocalCalculatedMembers
            If Client.RegisteredClient.RegisteredServers.Count <= 0 Then Return mvarLocalCalculatedMembers
            Dim oRegisteredServer As RegisteredServer = Client.RegisteredClient.RegisteredServers(Server.NetworkName)
            If oRegisteredServer Is Nothing Then Return mvarLocalCalculatedMembers

            Dim oRegisteredDatabase As RegisteredDatabase = oRegisteredServer.RegisteredDatabases(Database.Name)
            If oRegisteredDatabase Is Nothing Then Return mvarLocalCalculatedMembers

            Dim oRegisteredCube As RegisteredCube = oRegisteredDatabase.RegisteredCubes(Cube.Name)
            If oRegisteredCube Is Nothing Then Return mvarLocalCalculatedMembers

            Dim oRegisteredDimension As RegisteredDimension = oRegisteredCube.RegisteredDimensions(Dimension.Name)
            If oRegisteredDimension Is Nothing Then Return mvarLocalCalculatedMembers

            Dim oRegisteredHeirarchy As RegisteredHeirarchy = oRegisteredDimension.RegisteredHeirarchies(Name)
            If oRegisteredHeirarchy Is Nothing Then Return mvarLocalCalculatedMembers

            If oRegisteredHeirarchy.RegisteredMembers Is Nothing Then Return mvarLocalCalculatedMembers
            If oRegisteredHeirarchy.RegisteredMembers.Count <= 0 Then Return mvarLocalCalculatedMembers

            Dim oRegisteredMember As RegisteredMember
            For Each oRegisteredMember In oRegisteredHeirarchy.RegisteredMembers
                ' Only valid documents are used. The level is found by unique name in Levels,
                ' which may load levels from the server, and the parent member is found through
                ' that level; an entry whose level or parent cannot be resolved is skipped.
                If oRegisteredMember.IsValidDocument Then
                    Dim oLevel As Level = Nothing
                    Dim oParent As Member = Nothing
                    Dim oLocalCalculatedMember As LocalCalculatedMember = Nothing
                    oLevel = Me.Levels.ItemByUniqueName(oRegisteredMember.LevelName)
                    If Not oLevel Is Nothing Then
                        oParent = oLevel.MemberFromUniqueName(oRegisteredMember.ParentName, True, Nothing)
                    End If 'If Not oLevel Is nothing then
                    If Not oParent Is Nothing Then
                        oLocalCalculatedMember = New LocalCalculatedMember(oParent)
                        oLocalCalculatedMember.Name = oRegisteredMember.Name
                        oLocalCalculatedMember.UniqueName = UniqueName & ".[" & oRegisteredMember.Name & "]"
                        oLocalCalculatedMember.Expression = oRegisteredMember.MdxCommand
                        mvarLocalCalculatedMembers.Add(oLocalCalculatedMember)
                    End If
                End If 'If oRegisteredMember.IsValidDocument then
            Next
        Catch ex As Exception
        End Try
        ' On an error the loop stops, but the members added so far stay in the list and are
        ' returned. Because the list is then non-empty, later calls return it without retrying.
        Return mvarLocalCalculatedMembers
    End Function

    ''' <summary>
    ''' Same lazy registry load as GetLocalCalculatedMembers, for sets. A set needs no level or
    ''' parent, so every valid registered set is added.
    ''' </summary>
    Public Function GetLocalCalculatedSets() As LocalCalculatedSets
        If mvarLocalCalculatedSets Is Nothing Then mvarLocalCalculatedSets = New LocalCalculatedSets(Me)
        If Not mvarLocalCalculatedSets.Count <= 0 Then Return mvarLocalCalculatedSets
        Try
            If Client.RegisteredClient.RegisteredServers Is Nothing Then Return mvarLocalCalculatedSets
            If Client.RegisteredClient.RegisteredServers.Count <= 0 Then Return mvarLocalCalculatedSets
            Dim oRegisteredServer As RegisteredServer = Client.RegisteredClient.RegisteredServers(Server.NetworkName)
            If oRegisteredServer Is Nothing Then Return mvarLocalCalculatedSets

            Dim oRegisteredDatabase As RegisteredDatabase = oRegisteredServer.RegisteredDatabases(Database.Name)
            If oRegisteredDatabase Is Nothing Then Return mvarLocalCalculatedSets

            Dim oRegisteredCube As RegisteredCube = oRegisteredDatabase.RegisteredCubes(Cube.Name)
            If oRegisteredCube Is Nothing Then Return mvarLocalCalculatedSets

            Dim oRegisteredDimension As RegisteredDimension = oRegisteredCube.RegisteredDimensions(Dimension.Name)
            If oRegisteredDimension Is Nothing Then Return mvarLocalCalculatedSets

            Dim oRegisteredHeirarchy As RegisteredHeirarchy = oRegisteredDimension.RegisteredHeirarchies(Name)
            If oRegisteredHeirarchy Is Nothing Then Return mvarLocalCalculatedSets

            If oRegisteredHeirarchy.RegisteredSets Is Nothing Then Return mvarLocalCalculatedSets
            If oRegisteredHeirarchy.RegisteredSets.Count <= 0 Then Return mvarLocalCalculatedSets

            Dim oRegisteredSet As RegisteredSet
            For Each oRegisteredSet In oRegisteredHeirarchy.RegisteredSets
                If oRegisteredSet.IsValidDocument Then
                    Dim oLocalCalculatedSet As New LocalCalculatedSet(Me)
                    oLocalCalculatedSet.Name = oRegisteredSet.Name
                    oLocalCalculatedSet.UniqueName = "[" & oRegisteredSet.Name & "]"
                    ' The registered MDX is stored as read, without the brace wrapping that
                    ' EditLocalCalculatedSet applies.
                    oLocalCalculatedSet.Expression = oRegisteredSet.MdxCommand
                    mvarLocalCalculatedSets.Add(oLocalCalculatedSet)
                End If 'If oRegisteredSet.IsValidDocument then
            Next
        Catch ex As Exception
        End Try
        Return mvarLocalCalculatedSets
    End Function

    ''' <summary>
    ''' Follows the same flow as CreateLocalCalculatedMember, for sets. A case-insensitive name
    ''' clash with an in-memory set is reported in a message box, and the set is added to the list
    ''' only after the client registers it.
    ''' </summary>
    Public Function CreateLocalCalculatedSet(ByRef MyLocalCalculatedSet As LocalCalculatedSet) As Boolean
        Try
            If Client Is Nothing Then Return False
            If MyLocalCalculatedSet.Name Is Nothing Then Return False
            If MyLocalCalculatedSet.Expression Is Nothing Then Return False
            If MyLocalCalculatedSet.Name.Equals(String.Empty) Then Return False
            If MyLocalCalculatedSet.Expression.Equals(String.Empty) Then Return False

            If Me.LocalCalculatedSets.Count > 0 Then
                For i As Integer = 0 To Me.LocalCalculatedSets.Count - 1
                    If Me.LocalCalculatedSets.Item(i).Name.ToUpper.Equals(MyLocalCalculatedSet.Name.ToUpper) Then
                        MessageBox.Show("Local Calculated Set by this name already exists.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
                        Return False
                    End If
                Next
            End If

            If Client.RegisteredClient.RegisteredLocalCalculatedSet(MyLocalCalculatedSet) = True Then
                Me.LocalCalculatedSets.Add(MyLocalCalculatedSet)
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Unregisters first and touches the in-memory list only on success, removing the first entry
    ''' whose name matches ignoring case. It returns True after a successful unregister even when no
    ''' in-memory entry matched, and False when unregistering fails or throws.
    ''' </summary>
    Public Function RemoveLocalCalculatedMember(ByRef MyItem As LocalCalculatedMember) As Boolean
        Try
            If Client Is Nothing Then Return False
            If Client.RegisteredClient Is Nothing Then Return False
            If Client.RegisteredClient.UnRegisteredLocalCalculatedMember(MyItem) = True Then
                Dim bFound As Boolean
                Dim i As Int32
                If Me.LocalCalculatedMembers.Count > 0 Then
                    ' bFound is needed because a loop that ends without Exit For leaves i at
                    ' Count, one past the last index, so Item(i) must not be read then.
                    bFound = False
                    For i = 0 To mvarLocalCalculatedMembers.Count - 1
                        If mvarLocalCalculatedMembers.Item(i).Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then mvarLocalCalculatedMembers.Remove(mvarLocalCalculatedMembers.Item(i))
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Exit Try
        Finally
        End Try
        Return False
    End Function

    ''' <summary>
    ''' Set counterpart of RemoveLocalCalculatedMember, in the same order: the registry first, then
    ''' removal of the first case-insensitive name match from the in-memory list.
    ''' </summary>
    Public Function RemoveLocalCalculatedSet(ByRef MyItem As LocalCalculatedSet) As Boolean
        Try
            If Client Is Nothing Then Return False
            If Client.RegisteredClient Is Nothing Then Return False
            If Client.RegisteredClient.UnRegisteredLocalCalculatedSet(MyItem) = True Then
                Dim bFound As Boolean
                Dim i As Int32
                If Me.LocalCalculatedSets.Count > 0 Then
                    bFound = False
                    For i = 0 To mvarLocalCalculatedSets.Count - 1
                        If mvarLocalCalculatedSets.Item(i).Name.ToUpper.Equals(MyItem.Name.ToUpper) Then
                            bFound = True
                            Exit For
                        End If
                    Next
                    If bFound Then mvarLocalCalculatedSets.Remove(mvarLocalCalculatedSets.Item(i))
                End If
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Exit Try
        Finally
        End Try
        Return False
    End Function

#End Region

#Region " Hierarchy Set Display Folders "

    Private mvarSetDisplayFolders As GarroTix.Strings.CPStrings
    ''' <summary>
    ''' Computed once; when the folder list already has entries, it is returned as is. Otherwise, on
    ''' MSOLAPServer_2005 cubes with a default named set group, it scans the first default group's
    ''' named sets and takes those that have a display folder and whose SetDimensions equals this
    ''' hierarchy's unique name ignoring case. Each match records its folder and is put into a group
    ''' named after that folder. The group is looked up by name and created only when missing, so
    ''' sets sharing a folder end up in one group.
    ''' </summary>
    Public ReadOnly Property NamedSetDisplayFolders() As GarroTix.Strings.CPStrings
        Get
            If mvarSetDisplayFolders Is Nothing Then mvarSetDisplayFolders = New GarroTix.Strings.CPStrings
            ' The group collection is created here too because the scan below fills it;
            ' NamedSetGroups relies on that side effect.
            If mvarNamedSetGroups Is Nothing Then mvarNamedSetGroups = New NamedSetGroups(Me.Cube)
            Try
                If mvarSetDisplayFolders.Count > 0 Then Return mvarSetDisplayFolders
                ' Other server types get an empty folder list and no groups.
                If Not ServerType = OlapServerType.MSOLAPServer_2005 Then Return mvarSetDisplayFolders
                If Not Cube.IsDefaultNamedSetGroupPresent Then Return mvarSetDisplayFolders
                Dim oDefaultNamedSetGroup As NamedSetGroup = Cube.DefaultNamedSetGroups.Item(0)
                Dim oNamedSet As NamedSet
                For Each oNamedSet In oDefaultNamedSetGroup.NamedSets
                    If Not oNamedSet.SetDimensions = "" AndAlso Not oNamedSet.DisplayFolder = "" Then
                        If UniqueName.ToUpper.Equals(oNamedSet.SetDimensions.ToUpper) Then
                            mvarSetDisplayFolders.Add(oNamedSet.DisplayFolder)
                            Dim oNamedSetGroup As NamedSetGroup = Nothing
                            If mvarNamedSetGroups.Count > 0 Then
                                oNamedSetGroup = mvarNamedSetGroups.Item(oNamedSet.DisplayFolder)
                            End If
                            If oNamedSetGroup Is Nothing Then
                                oNamedSetGroup = New NamedSetGroup(Me.Cube, NamedSetGroupEnum.DefaultGroup)
                                oNamedSetGroup.Name = oNamedSet.DisplayFolder
                                mvarNamedSetGroups.Add(oNamedSetGroup)
                            End If
                            oNamedSetGroup.NamedSets.Add(oNamedSet)
                        End If
                    End If
                Next
            Catch ex As Exception

            End Try
            Return mvarSetDisplayFolders
        End Get
    End Property

    Private mvarNamedSetGroups As NamedSetGroups
    Public ReadOnly Property NamedSetGroups() As NamedSetGroups
        Get
            Try
                If mvarNamedSetGroups Is Nothing Then mvarNamedSetGroups = New NamedSetGroups(Me.Cube)
                If mvarNamedSetGroups.Count > 0 Then Return mvarNamedSetGroups
                ' When no groups exist yet, reading NamedSetDisplayFolders runs the folder scan,
                ' which fills mvarNamedSetGroups as a side effect. That read is why these checks
                ' are here, even though every branch returns the same collection.
                If Me.NamedSetDisplayFolders Is Nothing Then Return mvarNamedSetGroups
                If Me.NamedSetDisplayFolders.Count <= 0 Then Return mvarNamedSetGroups
                Return mvarNamedSetGroups
            Catch ex As Exception
            End Try
            Return mvarNamedSetGroups
        End Get
    End Property

#End Region

#Region " Invisible Levels "

    Private mvarInvisibleLevels As Levels

    Public ReadOnly Property InvisibleLevels() As Levels
        Get
            ' Created empty on first read; nothing in this class adds to it.
            If mvarInvisibleLevels Is Nothing Then mvarInvisibleLevels = New Levels(Me)
            Return mvarInvisibleLevels
        End Get
    End Property

#End Region



End Class
