' Represents one dimension of an OLAP cube reached through ADOMD.NET, holding its metadata and
' loading its hierarchies only when they are first asked for. The Heirarchies property first
' copies hierarchies from the connection's cube metadata objects and, if that yields none, reads
' them from the hierarchies schema rowset; each hierarchy then loads its own levels. The
' attribute, measure, parent-child, time and user lists and the display-folder groups are all
' filtered from that cached list. Sibling dimensions, the database, the server and the client are
' reached through the owning Cube. The short tooltip is built from localized resources and follows
' the language read from the main form.
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Threading

Imports GarroTix.Connectors.MSOlap80.Constants

''' <summary>
''' Holds the state of one cube dimension; every member that reaches outside the dimension goes
''' through mvarCube, so a Dimension must always be created with its owning cube.
''' </summary>
Public Class Dimension
    Inherits BaseOlapElement
    Implements Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region "Member vars"

    Private mvarOlapType As OlapType
    Private mvarDescription As String
    Private mvarType As DimensionTypeEnum
    Private mvarSubType As DimensionTypeEnum
    Private mvarIsPrivate As Boolean
    Private mvarIsShared As Boolean
    Private mvarIsVirtual As Boolean
    Private mvarCardinality As Integer
    Private mvarOrdinal As Integer
    Private mvarIsVisible As Boolean
    Private mvarIsReadWrite As Boolean
    Private mvarEnableRealTimeUpdates As Boolean
    Private mvarIsChanging As Boolean
    ''' <summary>
    ''' Set to LeafMembersOnly by the constructor; no other member of this class reads or changes
    ''' it.
    ''' </summary>
    Private mvarMembersWithData As MembersWithDataMode
    Private mvarDefaultHierarchy As String
    Private mvarHierarchyCount As Integer

    'Service vars
    Private mvarIsWriteEnabled As Boolean
    Private mvarCube As Cube
    ''' <summary>
    ''' Cache behind the Heirarchies property. An empty collection means "not loaded yet", so each
    ''' loader checks Count before it adds anything.
    ''' </summary>
    Private mvarHeirarchies As Heirarchies
    ''' <summary>
    ''' ADOMD.NET metadata object for this dimension. It is set by SetAdomdDefinition or by
    ''' ExtractHierarchies(Dimension), and DimensionType and the caption trimming read it.
    ''' </summary>
    Private mvarAdomdDimension As Microsoft.AnalysisServices.AdomdClient.Dimension
    Private mvarHierarchyGroups As HierarchyGroups
    Private mvarAttributeHierarchies As Heirarchies
    Private mvarMeasureHierarchies As Heirarchies
    Private mvarParentChildHierarchies As Heirarchies
    Private mvarTimeHierarchies As Heirarchies
    Private mvarUserHierarchies As Heirarchies

    ''' <summary>
    ''' Unique names of all loaded hierarchies joined with " || ". It is filled only by the ADOMD
    ''' metadata loader, not by the schema rowset loader.
    ''' </summary>
    Private mvarDimensionAllHierarchies As String
    ''' <summary>
    ''' Level strings of all hierarchies that were added, joined with " || ". Like the field above,
    ''' only the ADOMD metadata loader fills it.
    ''' </summary>
    Private mvarDimensionAllLevels As String

    Private mvarMeasureGroups As MeasureGroups

    ''' <summary>
    ''' Starts as English, so the first change in ShortTooltip happens only when the main form
    ''' reports a different language.
    ''' </summary>
    Private mvarSelectedLanguage As LanguageEnum = LanguageEnum.English
    Private mvarCulture As CultureInfo

    ''' <summary>
    ''' Created empty on first access. Nothing in this class adds to it.
    ''' </summary>
    Private mvarInvisibleHierarchies As Heirarchies

#End Region

#Region "Contructors/Destructors"

    ''' <summary>
    ''' Sets every field to a neutral default. The hierarchy collection is created here, so the
    ''' loaders can test its Count without a null check, although they still guard against Nothing.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)
        MyBase.New()
        mvarCube = MyCube
        mvarOlapType = OlapType.Dimension
        mvarDescription = ""
        Me.Caption = ""
        mvarType = DimensionTypeEnum.Other
        mvarSubType = DimensionTypeEnum.Other
        mvarIsPrivate = False
        mvarIsShared = False
        mvarIsVirtual = False
        mvarCardinality = 0
        mvarOrdinal = 0
        mvarIsVisible = False
        mvarIsReadWrite = False
        mvarEnableRealTimeUpdates = False
        mvarIsChanging = False
        mvarMembersWithData = MembersWithDataMode.LeafMembersOnly
        mvarDefaultHierarchy = ""
        mvarHierarchyCount = 0
        mvarAdomdDimension = Nothing
        mvarHeirarchies = New Heirarchies(Me)
        mvarDimensionAllLevels = ""
        mvarDimensionAllHierarchies = ""
    End Sub

    ''' <summary>
    ''' Chains to the cube-only constructor and then sets the base-class name fields. UniqueName is
    ''' what the schema rowset loader uses to restrict its query to this dimension.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube, ByVal MyName As String, ByVal MyUniqueName As String)
        Me.New(MyCube)
        mvarName = MyName
        mvarUniqueName = MyUniqueName
    End Sub

#End Region

#Region "Properties"

    Public Property DimensionAllHierarchies() As String
        Get
            Return mvarDimensionAllHierarchies
        End Get
        Set(ByVal Value As String)
            mvarDimensionAllHierarchies = Value
        End Set
    End Property

    Public Property DimensionAllLevels() As String
        Get
            Return mvarDimensionAllLevels
        End Get
        Set(ByVal Value As String)
            mvarDimensionAllLevels = Value
        End Set
    End Property

    ''' <summary>
    ''' Delegates to the cube's server. HasTrueHierarchies and the schema rowset loader choose their
    ''' behaviour from this value.
    ''' </summary>
    Public ReadOnly Property ServerType() As OlapServerType
        Get
            Return Me.Server.ServerType
        End Get
    End Property

    ''' <summary>
    ''' Returns the cube's dimension at position 0, regardless of where this dimension stands in the
    ''' list.
    ''' </summary>
    Public ReadOnly Property FirstDimension() As Dimension
        Get
            Return Cube.Dimensions(0)
        End Get
    End Property

    ''' <summary>
    ''' Searches the cube's dimension list by reference, not by name. It returns Nothing when this
    ''' dimension is first or is not in the list at all. For example, with dimensions A, B, C and Me
    ''' = B, it finds index 1 and returns A.
    ''' </summary>
    Public ReadOnly Property PreviousDimension() As Dimension
        Get
            For index As Integer = 0 To Cube.Dimensions.Count - 1
                If Cube.Dimensions.Item(index) Is Me Then
                    If index > 0 Then
                        Return Cube.Dimensions.Item(index - 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Mirror of PreviousDimension: a reference search that returns the next entry, or Nothing when
    ''' this dimension is last or not in the list. With A, B, C and Me = B it returns C.
    ''' </summary>
    Public ReadOnly Property NextDimension() As Dimension
        Get
            For index As Integer = 0 To Cube.Dimensions.Count - 1
                If Cube.Dimensions.Item(index) Is Me Then
                    If index < Cube.Dimensions.Count - 1 Then
                        Return Cube.Dimensions.Item(index + 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Returns the entry at Count - 1 of the cube's dimension list, the counterpart of
    ''' FirstDimension.
    ''' </summary>
    Public ReadOnly Property LastDimension() As Dimension
        Get
            Return Cube.Dimensions(Cube.Dimensions.Count - 1)
        End Get
    End Property

    ''' <summary>
    ''' Loads hierarchies lazily and caches them. A non-empty cache is returned at once. Otherwise
    ''' the ADOMD cube metadata path is tried, and the schema rowset path is used only if that left
    ''' the cache empty. Exceptions on both paths are swallowed, so the result can be an empty
    ''' collection, and the next access will try to load again.
    ''' </summary>
    Public ReadOnly Property Heirarchies() As Heirarchies
        Get
            Dim MyCube As Microsoft.AnalysisServices.AdomdClient.CubeDef
            Dim MyDimension As Microsoft.AnalysisServices.AdomdClient.Dimension

            If mvarHeirarchies Is Nothing Then mvarHeirarchies = New Heirarchies(Me)
            If mvarHeirarchies.Count > 0 Then Return mvarHeirarchies

            Try
                ' The metadata path needs an open connection, a cube of the same name, and a
                ' dimension found by this dimension's Name (not UniqueName) that has at least one
                ' hierarchy.
                If Me.Database.ActiveConnection IsNot Nothing Then
                    MyCube = Me.Database.ActiveConnection.Cubes(Cube.Name)
                    If MyCube IsNot Nothing AndAlso MyCube.Dimensions IsNot Nothing AndAlso MyCube.Dimensions.Count > 0 Then
                        MyDimension = MyCube.Dimensions(Name)
                        If MyDimension IsNot Nothing AndAlso MyDimension.Hierarchies IsNot Nothing AndAlso MyDimension.Hierarchies.Count > 0 Then
                            ExtractHierarchies(MyDimension)     'This approach is faster
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try

            If mvarHeirarchies.Count > 0 Then Return mvarHeirarchies

            ' Fallback when the metadata path added nothing. The schema rowset loader appends to
            ' the cache, and it is reached only while the cache is still empty, so hierarchies are
            ' not added twice.
            Try
                ExtractHierarchies()
            Catch ex As Exception
            End Try

            Return mvarHeirarchies
        End Get
    End Property

    Public ReadOnly Property Cube() As Cube
        Get
            Return mvarCube
        End Get
    End Property

    Public ReadOnly Property Database() As Database
        Get
            Return mvarCube.Database
        End Get
    End Property

    Public ReadOnly Property Server() As Server
        Get
            Return mvarCube.Server
        End Get
    End Property

    Public ReadOnly Property Client() As Client
        Get
            Return mvarCube.Client
        End Get
    End Property

    Public Property Description() As String
        Get
            Return mvarDescription
        End Get
        Set(ByVal Value As String)
            mvarDescription = Value
        End Set
    End Property

    Public Property Type() As DimensionTypeEnum
        Get
            Return mvarType
        End Get
        Set(ByVal Value As DimensionTypeEnum)
            mvarType = Value
        End Set
    End Property

    Public Property SubType() As DimensionTypeEnum
        Get
            Return mvarSubType
        End Get
        Set(ByVal Value As DimensionTypeEnum)
            mvarSubType = Value
        End Set
    End Property

    Public Property DefaultHierarchyName() As String
        Get
            Return mvarDefaultHierarchy
        End Get
        Set(ByVal Value As String)
            mvarDefaultHierarchy = Value
        End Set
    End Property

    ''' <summary>
    ''' Finds the loaded hierarchy whose UniqueName equals DefaultHierarchyName exactly, loading
    ''' hierarchies first if needed. It returns Nothing when none matches, including when the name
    ''' was never set.
    ''' </summary>
    Public ReadOnly Property DefaultHierarchy() As Heirarchy
        Get
            Dim MyRecord As Heirarchy

            For index As Integer = 0 To Me.Heirarchies.Count - 1
                MyRecord = Me.Heirarchies(index)
                If MyRecord.UniqueName = DefaultHierarchyName Then
                    Return MyRecord
                End If
            Next

            Return Nothing

        End Get
    End Property

    ''' <summary>
    ''' Returns False when no hierarchies could be loaded. It also returns False for a server type
    ''' that has no case, because a Boolean property that ends without Return gives False.
    ''' </summary>
    Public ReadOnly Property HasTrueHierarchies() As Boolean
        Get
            'This method checks if cube has at least one "true" hierarchy. For SSAS 2003 due to support for access
            '"list" level this is a boolean flag. For SSAS 2005 we check if IsTrueHierarchy is False for all
            '"true" hierarchies in cube.
            If Me.Heirarchies.Count > 0 Then
                Select Case ServerType
                    ' For this server type only the first hierarchy is checked.
                    Case OlapServerType.MONDRIAN
                        Return Me.Heirarchies(0).IsTrueHierarchy
                    Case OlapServerType.MSOLAPServer_2000
                        ' The loop stops at the first hierarchy whose IsTrueHierarchy is True, so
                        ' the result is True if any hierarchy is a true one. For flags False,
                        ' True, False the loop stops after the second one and returns True.
                        Dim myFlag As Boolean = False
                        For Each MyHeirarchy As Heirarchy In Me.Heirarchies
                            If myFlag Then           'Found true hierarchy
                                Exit For
                            Else                    'Not found yet
                                myFlag = MyHeirarchy.IsTrueHierarchy
                            End If
                        Next
                        Return myFlag
                    Case OlapServerType.MSOLAPServer_2005
                        Dim myFlag As Boolean = False
                        For Each MyHeirarchy As Heirarchy In Me.Heirarchies
                            If myFlag Then           'Found true hierarchy
                                Exit For
                            Else                    'Not found yet
                                myFlag = MyHeirarchy.IsTrueHierarchy
                            End If
                        Next
                        Return myFlag
                    Case OlapServerType.MSOLAPServer_2005
                        Dim myFlag As Boolean = False
                        For Each MyHeirarchy As Heirarchy In Me.Heirarchies
                            If myFlag Then           'Found true hierarchy
                                Exit For
                            Else                    'Not found yet
                                myFlag = MyHeirarchy.IsTrueHierarchy
                            End If
                        Next
                        Return myFlag
                    Case OlapServerType.MSOLAPServer_2008
                        Dim myFlag As Boolean = False
                        For Each MyHeirarchy As Heirarchy In Me.Heirarchies
                            If myFlag Then           'Found true hierarchy
                                Exit For
                            Else                    'Not found yet
                                myFlag = MyHeirarchy.IsTrueHierarchy
                            End If
                        Next
                        Return myFlag

                End Select
            Else
                Return False
            End If

        End Get
    End Property

    Public Property IsReadWrite() As Boolean
        Get
            Return mvarIsReadWrite
        End Get
        Set(ByVal Value As Boolean)
            mvarIsReadWrite = Value
        End Set
    End Property

    Public Property IsVisible() As Boolean
        Get
            Return mvarIsVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVisible = Value
        End Set
    End Property

    Public Property IsVirtual() As Boolean
        Get
            Return mvarIsVirtual
        End Get
        Set(ByVal Value As Boolean)
            mvarIsVirtual = Value
        End Set
    End Property

    Public Property IsWriteEnabled() As Boolean
        Get
            Return mvarIsWriteEnabled
        End Get
        Set(ByVal Value As Boolean)
            mvarIsWriteEnabled = Value
        End Set
    End Property

    ''' <summary>
    ''' Compares the stored Type field, which is set through the Type property. It does not use the
    ''' DimensionType read from the ADOMD object.
    ''' </summary>
    Public ReadOnly Property IsMeasureDimension() As Boolean
        Get
            Return Type = DimensionTypeEnum.Measure
        End Get
    End Property

    Public ReadOnly Property IsStandardDimension() As Boolean
        Get
            ' True for Unknown and for every enum value ordered after Measure. Measure itself and
            ' the values before it, other than Unknown, count as non-standard.
            Return Type = DimensionTypeEnum.Unknown Or Type > DimensionTypeEnum.Measure
        End Get
    End Property

    Public ReadOnly Property IsTimeDimension() As Boolean
        Get
            Return Type = DimensionTypeEnum.Time

        End Get
    End Property

    ''' <summary>
    ''' Ordinal and OrdinalNumber read and write the same field, so setting either one changes both.
    ''' </summary>
    Public Property Ordinal() As Integer
        Get
            Return mvarOrdinal
        End Get
        Set(ByVal Value As Integer)
            mvarOrdinal = Value
        End Set
    End Property

    Public Property OrdinalNumber() As Integer
        Get
            Return mvarOrdinal
        End Get
        Set(ByVal Value As Integer)
            mvarOrdinal = Value
        End Set
    End Property

    ''' <summary>
    ''' MembersCardinality and Cardinality share one field and are interchangeable.
    ''' </summary>
    Public Property MembersCardinality() As Integer
        Get
            Return mvarCardinality
        End Get
        Set(ByVal Value As Integer)
            mvarCardinality = Value
        End Set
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
            Return mvarAdomdDimension
        End Get
    End Property

    Public Property IsPrivate() As Boolean
        Get
            Return mvarIsPrivate
        End Get
        Set(ByVal Value As Boolean)
            mvarIsPrivate = Value
        End Set
    End Property

    Public Property IsShared() As Boolean
        Get
            Return mvarIsShared
        End Get
        Set(ByVal Value As Boolean)
            mvarIsShared = Value
        End Set
    End Property

    ''' <summary>
    ''' A stored value that is set from outside. It is not kept in step with Heirarchies.Count.
    ''' </summary>
    Public Property HierarchyCount() As Integer
        Get
            Return mvarHierarchyCount
        End Get
        Set(ByVal Value As Integer)
            mvarHierarchyCount = Value
        End Set
    End Property

    ''' <summary>
    ''' Created empty on first access and then reused. This class itself adds nothing to it.
    ''' </summary>
    Public ReadOnly Property MeasureGroups() As MeasureGroups
        Get
            If mvarMeasureGroups Is Nothing Then mvarMeasureGroups = New MeasureGroups(Me)
            Return mvarMeasureGroups
        End Get
    End Property

    ''' <summary>
    ''' Reads the type live from the ADOMD object once one is attached, and falls back to Other
    ''' before that. It can differ from the Type property, which holds a separately stored value.
    ''' </summary>
    Public ReadOnly Property DimensionType() As DimensionTypeEnum
        Get
            If mvarAdomdDimension IsNot Nothing Then Return mvarAdomdDimension.DimensionType
            Return DimensionTypeEnum.Other
        End Get
    End Property

    ''' <summary>
    ''' Builds one group per distinct non-empty DisplayFolder, but only while no groups exist. For
    ''' example, folders "Geo", "Geo", "" and "Time" give two groups: Geo with two hierarchies and
    ''' Time with one. The hierarchy with no folder stays ungrouped.
    ''' </summary>
    Public ReadOnly Property HierarchyGroups() As HierarchyGroups
        Get
            If mvarHierarchyGroups Is Nothing Then
                mvarHierarchyGroups = New HierarchyGroups(Me)
            End If
            If mvarHierarchyGroups.Count = 0 Then
                Dim myFlag As Boolean
                For Each myHierarchy As Heirarchy In Heirarchies
                    If Not myHierarchy.DisplayFolder = "" Then
                        myFlag = False
                        ' Folder names are compared with String.Equals, so the match is
                        ' case-sensitive: "Geo" and "geo" become separate groups.
                        For Each myHierarchyGroup As HierarchyGroup In mvarHierarchyGroups
                            If myHierarchyGroup.Name.Equals(myHierarchy.DisplayFolder) Then
                                myFlag = True
                                Exit For
                            End If
                        Next
                        If Not myFlag Then
                            Dim myHierarchyGroup As New Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup(mvarHierarchyGroups, myHierarchy.DisplayFolder)
                            mvarHierarchyGroups.Add(myHierarchyGroup)
                        End If
                        ' Each grouped hierarchy gets a link back to its group and is added to
                        ' that group's own list, so both directions are set in one pass.
                        If mvarHierarchyGroups.Count > 0 Then
                            If mvarHierarchyGroups(myHierarchy.DisplayFolder) IsNot Nothing Then
                                myHierarchy.HierarchyGroup = mvarHierarchyGroups(myHierarchy.DisplayFolder)
                                mvarHierarchyGroups(myHierarchy.DisplayFolder).Hierarchies.Add(myHierarchy)
                            End If
                        End If
                    End If
                Next
            End If
            Return mvarHierarchyGroups
        End Get
    End Property

    ''' <summary>
    ''' Filters the loaded hierarchies by IsAttributeHierarchy and caches the result. Because an
    ''' empty result looks the same as "not built", a dimension with no attribute hierarchies runs
    ''' the filter again on every access. This one reuses its existing collection instance, while
    ''' the other filtered lists replace theirs.
    ''' </summary>
    Public ReadOnly Property AttributeHierarchies() As Heirarchies
        Get
            If mvarAttributeHierarchies Is Nothing Then mvarAttributeHierarchies = New Heirarchies(Me)
            If mvarAttributeHierarchies.Count = 0 Then
                For index As Integer = 0 To Me.Heirarchies.Count - 1
                    If Me.Heirarchies(index).IsAttributeHierarchy Then mvarAttributeHierarchies.Add(Me.Heirarchies(index))
                Next
            End If
            Return mvarAttributeHierarchies
        End Get
    End Property

    ''' <summary>
    ''' Same pattern as AttributeHierarchies, filtering on IsMeasureHierarchy. When the list is
    ''' empty it is swapped for a new instance before filtering, so a reference taken earlier to an
    ''' empty list is not filled in.
    ''' </summary>
    Public ReadOnly Property MeasureHierarchies() As Heirarchies
        Get
            If mvarMeasureHierarchies Is Nothing Then mvarMeasureHierarchies = New Heirarchies(Me)
            If mvarMeasureHierarchies.Count = 0 Then
                mvarMeasureHierarchies = New Heirarchies(Me)
                For index As Integer = 0 To Me.Heirarchies.Count - 1
                    If Me.Heirarchies(index).IsMeasureHierarchy Then mvarMeasureHierarchies.Add(Me.Heirarchies(index))
                Next
            End If
            Return mvarMeasureHierarchies
        End Get
    End Property

    ''' <summary>
    ''' Filters on IsParentChildHierarchy. It is rebuilt into a fresh instance whenever it is empty.
    ''' </summary>
    Public ReadOnly Property ParentChildHierarchies() As Heirarchies
        Get
            If mvarParentChildHierarchies Is Nothing Then mvarParentChildHierarchies = New Heirarchies(Me)
            If mvarParentChildHierarchies.Count = 0 Then
                mvarParentChildHierarchies = New Heirarchies(Me)
                For index As Integer = 0 To Me.Heirarchies.Count - 1
                    If Me.Heirarchies(index).IsParentChildHierarchy Then mvarParentChildHierarchies.Add(Me.Heirarchies(index))
                Next
            End If
            Return mvarParentChildHierarchies
        End Get
    End Property

    ''' <summary>
    ''' Filters on IsTimeHierarchy. It is rebuilt into a fresh instance whenever it is empty.
    ''' </summary>
    Public ReadOnly Property TimeHierarchies() As Heirarchies
        Get
            If mvarTimeHierarchies Is Nothing Then mvarTimeHierarchies = New Heirarchies(Me)
            If mvarTimeHierarchies.Count = 0 Then
                mvarTimeHierarchies = New Heirarchies(Me)
                For index As Integer = 0 To Me.Heirarchies.Count - 1
                    If Me.Heirarchies(index).IsTimeHierarchy Then mvarTimeHierarchies.Add(Me.Heirarchies(index))
                Next
            End If
            Return mvarTimeHierarchies
        End Get
    End Property

    ''' <summary>
    ''' Filters on IsUserHierarchy. It is rebuilt into a fresh instance whenever it is empty.
    ''' </summary>
    Public ReadOnly Property UserHierarchies() As Heirarchies
        Get
            If mvarUserHierarchies Is Nothing Then mvarUserHierarchies = New Heirarchies(Me)
            If mvarUserHierarchies.Count = 0 Then
                mvarUserHierarchies = New Heirarchies(Me)
                For index As Integer = 0 To Me.Heirarchies.Count - 1
                    If Me.Heirarchies(index).IsUserHierarchy Then mvarUserHierarchies.Add(Me.Heirarchies(index))
                Next
            End If
            Return mvarUserHierarchies
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Attaches the ADOMD dimension without loading anything. Afterwards DimensionType reads from
    ''' it, and so does the caption trimming in ExtractHierarchies(Dimension).
    ''' </summary>
    Friend Sub SetAdomdDefinition(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Dimension)
        mvarAdomdDimension = MyAdomdObject
    End Sub

    ''' <summary>
    ''' Loads hierarchies from the hierarchies schema rowset of the active connection. It appends to
    ''' the cache without checking what is already there, so callers must call it only while the
    ''' cache is empty, as the Heirarchies property does. It does nothing when there is no
    ''' connection or the rowset has no rows, and it swallows all errors.
    ''' </summary>
    Friend Sub ExtractHierarchies()
        Dim Headers() As String
        Dim Table As System.Data.DataTable
        Dim Row As System.Data.DataRow
        Dim MyHeirarchy As Heirarchy

        Try

            ' Restriction values in the schema's order: catalog, schema, cube, dimension unique
            ' name, hierarchy name and hierarchy unique name. The Nothing entries leave those
            ' columns unrestricted, so every hierarchy of this dimension in this cube is returned.
            Headers = New String() {Me.Database.Name, Nothing, Me.Cube.Name, UniqueName, Nothing, Nothing}

            If Me.Database.ActiveConnection Is Nothing Then Exit Sub

            Table = Me.Database.ActiveConnection.GetSchemaDataSet(Microsoft.AnalysisServices.AdomdClient.AdomdSchemaGuid.Hierarchies, Headers).Tables(0)

            If Table IsNot Nothing Then

                If Table.Rows Is Nothing Then Exit Sub
                If Table.Rows.Count <= 0 Then Exit Sub

                For Each Row In Table.Rows
                    Try
                    MyHeirarchy = New Heirarchy(Me)
                    ' Each column is copied only when it is not DBNull, so the Heirarchy keeps its
                    ' own default for missing values. A column absent from the table throws, which
                    ' skips the whole row.
                    If Not IsDBNull(Row("HIERARCHY_NAME")) Then MyHeirarchy.Name = Row("HIERARCHY_NAME")
                    If Not IsDBNull(Row("HIERARCHY_UNIQUE_NAME")) Then MyHeirarchy.UniqueName = Row("HIERARCHY_UNIQUE_NAME")
                    If Not IsDBNull(Row("HIERARCHY_CAPTION")) Then MyHeirarchy.Caption = Row("HIERARCHY_CAPTION")
                    If Not IsDBNull(Row("DIMENSION_TYPE")) Then MyHeirarchy.DimensionType = CInt(Row("DIMENSION_TYPE"))
                    If Not IsDBNull(Row("HIERARCHY_CARDINALITY")) Then MyHeirarchy.Cardinality = CInt(Row("HIERARCHY_CARDINALITY"))
                    If Not IsDBNull(Row("DEFAULT_MEMBER")) Then MyHeirarchy.DefaultMember = Row("DEFAULT_MEMBER")
                    If Not IsDBNull(Row("ALL_MEMBER")) Then MyHeirarchy.AllMember = Row("ALL_MEMBER")
                    If Not IsDBNull(Row("STRUCTURE")) Then MyHeirarchy.Structure = CInt(Row("STRUCTURE"))
                    If Not IsDBNull(Row("IS_VIRTUAL")) Then MyHeirarchy.IsVirtual = CBool(Row("IS_VIRTUAL"))
                    If Not IsDBNull(Row("IS_READWRITE")) Then MyHeirarchy.IsReadWrite = CBool(Row("IS_READWRITE"))
                    If Not IsDBNull(Row("DIMENSION_UNIQUE_SETTINGS")) Then MyHeirarchy.DimensionUniqueSettings = CInt(Row("DIMENSION_UNIQUE_SETTINGS"))
                    If Not IsDBNull(Row("DIMENSION_MASTER_UNIQUE_NAME")) Then MyHeirarchy.DimensionMasterUniqueName = Row("DIMENSION_MASTER_UNIQUE_NAME")
                    If Not IsDBNull(Row("DIMENSION_IS_VISIBLE")) Then MyHeirarchy.DimensionIsVisible = CBool(Row("DIMENSION_IS_VISIBLE"))
                    If Not IsDBNull(Row("HIERARCHY_ORDINAL")) Then MyHeirarchy.Ordinal = CInt(Row("HIERARCHY_ORDINAL"))
                    If Not IsDBNull(Row("DIMENSION_IS_SHARED")) Then MyHeirarchy.DimensionIsShared = CBool(Row("DIMENSION_IS_SHARED"))
                    ' The display folder is read only for this server type. For other servers the
                    ' schema path leaves DisplayFolder unset, and HierarchyGroups then forms no
                    ' groups from these hierarchies.
                    If ServerType = OlapServerType.MSOLAPServer_2005 Then
                        If Not IsDBNull(Row("HIERARCHY_DISPLAY_FOLDER")) Then MyHeirarchy.DisplayFolder = CStr(Row("HIERARCHY_DISPLAY_FOLDER"))
                    End If
                    ' Levels are loaded before the hierarchy is added. A row that fails is skipped,
                    ' and the rows after it are still loaded.
                    MyHeirarchy.ExtractLevels()

                    mvarHeirarchies.Add(MyHeirarchy)
                    Catch ex As Exception
                    End Try
                Next
            End If

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Copies hierarchies from ADOMD.NET metadata objects. Unlike the schema path, it also fills
    ''' DimensionAllHierarchies and DimensionAllLevels. Once the input has passed the guards, the
    ''' dimension reference is stored, so DimensionType and the caption trimming use it. Hierarchies
    ''' are added only when the cache is empty, so a second call attaches the object again but does
    ''' not add hierarchies twice.
    ''' </summary>
    Friend Sub ExtractHierarchies(ByRef MyAdomdObject As Microsoft.AnalysisServices.AdomdClient.Dimension)

        Dim MyHierarchy As Heirarchy
        Dim MyAdomdHierarchy As Microsoft.AnalysisServices.AdomdClient.Hierarchy
        Dim MyProperty As Microsoft.AnalysisServices.AdomdClient.Property
        Dim strValue As String

        Dim strUniqueNames As String = ""
        Dim strAllLevels As String = ""

        If mvarHeirarchies Is Nothing Then mvarHeirarchies = New Heirarchies(Me)
        If MyAdomdObject Is Nothing Then Exit Sub
        If MyAdomdObject.Hierarchies Is Nothing Then Exit Sub
        If MyAdomdObject.Hierarchies.Count <= 0 Then Exit Sub
        mvarAdomdDimension = MyAdomdObject

        If mvarHeirarchies.Count = 0 Then

            For Each MyAdomdHierarchy In MyAdomdObject.Hierarchies

                ' A hierarchy with an empty name is named after this dimension's UniqueName
                ' instead, so every Heirarchy gets a non-empty name as long as the dimension has
                ' one.
                If MyAdomdHierarchy.Name.Length > 0 Then
                    MyHierarchy = New Heirarchy(Me, MyAdomdHierarchy.Name, MyAdomdHierarchy.UniqueName)
                Else
                    MyHierarchy = New Heirarchy(Me, UniqueName, MyAdomdHierarchy.UniqueName)
                End If

                Try

                    MyHierarchy.Description = MyAdomdHierarchy.Description
                    MyHierarchy.UniqueName = MyAdomdHierarchy.UniqueName
                    MyHierarchy.HierarchyOrigin = MyAdomdHierarchy.HierarchyOrigin

                    ' The unique name is appended before the properties and levels are copied. A
                    ' hierarchy whose later steps throw is therefore still listed in
                    ' DimensionAllHierarchies even though it is missing from the collection.
                    strUniqueNames = strUniqueNames & MyHierarchy.UniqueName & " || "

                    If MyAdomdHierarchy.Properties IsNot Nothing AndAlso MyAdomdHierarchy.Properties.Count > 0 Then

                        For Each MyProperty In MyAdomdHierarchy.Properties
                            ' Each property is dispatched by name. Names without a case are
                            ' ignored, and several names have cases that deliberately do nothing.
                            Select Case MyProperty.Name
                                Case "HIERARCHY_CAPTION"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("HIERARCHY_CAPTION").Value) Then
                                        strValue = ""
                                        strValue = MyAdomdHierarchy.Properties.Item("HIERARCHY_CAPTION").Value
                                        ' Removes the dimension-caption prefix from the hierarchy
                                        ' caption. For example, dimension "Product" with caption
                                        ' "Product.Category" gives "Category". String.Replace
                                        ' removes every occurrence of "Product." and not just the
                                        ' leading one. If nothing is left, the full caption is
                                        ' kept.
                                        If strValue.StartsWith(mvarAdomdDimension.Caption & ".") Then
                                            strValue = MyAdomdHierarchy.Properties.Item("HIERARCHY_CAPTION").Value
                                            strValue = strValue.Replace(mvarAdomdDimension.Caption & ".", "")
                                            If String.IsNullOrEmpty(strValue) Then
                                                MyHierarchy.Caption = MyAdomdHierarchy.Properties.Item("HIERARCHY_CAPTION").Value
                                            Else
                                                MyHierarchy.Caption = strValue
                                            End If
                                        Else
                                            MyHierarchy.Caption = MyAdomdHierarchy.Properties.Item("HIERARCHY_CAPTION").Value
                                        End If
                                    End If
                                Case "DIMENSION_TYPE"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DIMENSION_TYPE").Value) Then _
                                        MyHierarchy.DimensionType = CInt(MyAdomdHierarchy.Properties.Item("DIMENSION_TYPE").Value)
                                Case "HIERARCHY_CARDINALITY"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("HIERARCHY_CARDINALITY").Value) Then _
                                        MyHierarchy.Cardinality = CInt(MyAdomdHierarchy.Properties.Item("HIERARCHY_CARDINALITY").Value)
                                Case "DEFAULT_MEMBER"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DEFAULT_MEMBER").Value) Then _
                                        MyHierarchy.DefaultMember = MyAdomdHierarchy.Properties.Item("DEFAULT_MEMBER").Value
                                Case "ALL_MEMBER"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("ALL_MEMBER").Value) Then _
                                        MyHierarchy.AllMember = MyAdomdHierarchy.Properties.Item("ALL_MEMBER").Value
                                Case "DESCRIPTION"
                                    'pass
                                Case "STRUCTURE"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("STRUCTURE").Value) Then _
                                        MyHierarchy.Structure = CInt(MyAdomdHierarchy.Properties.Item("STRUCTURE").Value)
                                Case "IS_VIRTUAL"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("IS_VIRTUAL").Value) Then _
                                        MyHierarchy.IsVirtual = CBool(MyAdomdHierarchy.Properties.Item("IS_VIRTUAL").Value)
                                Case "IS_READWRITE"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("IS_READWRITE").Value) Then _
                                        MyHierarchy.IsReadWrite = CBool(MyAdomdHierarchy.Properties.Item("IS_READWRITE").Value)
                                Case "DIMENSION_UNIQUE_SETTINGS"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DIMENSION_UNIQUE_SETTINGS").Value) Then _
                                        MyHierarchy.DimensionUniqueSettings = CInt(MyAdomdHierarchy.Properties.Item("DIMENSION_UNIQUE_SETTINGS").Value)
                                Case "DIMENSION_MASTER_UNIQUE_NAME"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DIMENSION_MASTER_UNIQUE_NAME").Value) Then _
                                        MyHierarchy.DimensionMasterUniqueName = MyAdomdHierarchy.Properties.Item("DIMENSION_MASTER_UNIQUE_NAME").Value
                                Case "DIMENSION_IS_VISIBLE"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DIMENSION_IS_VISIBLE").Value) Then _
                                        MyHierarchy.DimensionIsVisible = CBool(MyAdomdHierarchy.Properties.Item("DIMENSION_IS_VISIBLE").Value)
                                Case "HIERARCHY_ORDINAL"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("HIERARCHY_ORDINAL").Value) Then _
                                        MyHierarchy.Ordinal = CInt(MyAdomdHierarchy.Properties.Item("HIERARCHY_ORDINAL").Value)
                                Case "DIMENSION_IS_SHARED"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("DIMENSION_IS_SHARED").Value) Then _
                                        MyHierarchy.DimensionIsShared = CBool(MyAdomdHierarchy.Properties.Item("DIMENSION_IS_SHARED").Value)
                                Case "HIEARARCHY_IS_VISIBLE"
                                    'pass
                                Case "HIERARCHY_ORIGIN"
                                    'pass
                                Case "HIERARCHY_DISPLAY_FOLDER"
                                    If Not IsDBNull(MyAdomdHierarchy.Properties.Item("HIERARCHY_DISPLAY_FOLDER").Value) Then _
                                        MyHierarchy.DisplayFolder = CStr(MyAdomdHierarchy.Properties.Item("HIERARCHY_DISPLAY_FOLDER").Value)
                                Case "INSTANCE_SELECTION"
                            End Select
                        Next
                    End If

                    ' Levels are loaded before the hierarchy is added. If level loading throws,
                    ' the hierarchy is not added and its level string is not appended.
                    MyHierarchy.ExtractLevels(MyAdomdHierarchy)
                    mvarHeirarchies.Add(MyHierarchy)

                    strAllLevels = strAllLevels & MyHierarchy.HierarchyAllLevelsString & " || "

                Catch ex As Exception
                End Try
            Next MyAdomdHierarchy
            ' Removes the trailing four-character " || " separator. For example, "[P].[A] ||
            ' [P].[B] || " becomes "[P].[A] || [P].[B]".
            DimensionAllHierarchies = strUniqueNames.Substring(0, strUniqueNames.Length - 4)
            ' The length check makes the result an empty string when no hierarchy was added.
            DimensionAllLevels = If(strAllLevels.Length >= 4, strAllLevels.Substring(0, strAllLevels.Length - 4), "")
        End If

    End Sub

    Public Sub ResetLocalization() Implements Connectors.MSOlap80.AdomdInterop.Server.ILocalization.ResetLocalization

    End Sub

    ''' <summary>
    ''' The setter acts only when the language really changes. It maps the language to a specific
    ''' culture for this element. Languages without a case keep whatever culture was set before.
    ''' </summary>
    Public Property SelectedLanguage() As LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal value As LanguageEnum)
            If Not (mvarSelectedLanguage = value) Then
                mvarSelectedLanguage = value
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

    ''' <summary>
    ''' Builds a tooltip and caches it in the base-class field. The cached text is returned until
    ''' the language changes, which clears it.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            'Culture of thread changes on form level (FormMain) for the whole server, not for current element
            'Because of that we check every time whether culture of thread has changed and change culture of element
            'to be synchronized with Culture of thread
            Try
                ' Reads the SelectedLanguage property of the open form named "FormMain" through
                ' reflection. If there is no such form or no such property, the exception is
                ' swallowed and the cached text in the current language is used.
                Dim MyMainForm As System.Windows.Forms.Form = Application.OpenForms("FormMain")
                Dim MyPropertyInfo As System.Reflection.PropertyInfo = MyMainForm.GetType().GetProperty("SelectedLanguage")
                Dim myLanguage As Object = MyPropertyInfo.GetValue(MyMainForm, Nothing)
                Dim TempLanguage As LanguageEnum = CType(myLanguage, LanguageEnum)
                If Not (TempLanguage = Me.SelectedLanguage) Then
                    Me.SelectedLanguage = TempLanguage
                    ' Switches the shared resource class to this element's culture before the text
                    ' is rebuilt. The lines below then read localized labels in the new language.
                    My.Resources.CubePlayerLocalization.Culture = mvarCulture
                    mvarShortTooltip = ""
                End If
            Catch ex As Exception
            End Try
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip += vbCrLf & My.Resources.CubePlayerLocalization.Z00001_NAME & ": " & Name & vbCrLf
                ' The caption line is added only when the caption is non-empty and differs from
                ' the name, so the name is not repeated.
                If Not (Caption = "" OrElse Caption.Equals(Name)) Then mvarShortTooltip += vbCrLf & My.Resources.CubePlayerLocalization.Z00001_CAPTION & ": " & Caption & vbCrLf
                ' Reading the hierarchy count triggers hierarchy loading if it has not happened
                ' yet, so the first tooltip can query the server.
                mvarShortTooltip += vbCrLf & My.Resources.CubePlayerLocalization.Z00001_HIERARCHIES_COUNT & ": " & Me.Heirarchies.Count.ToString()
                If Not (Description = "") Then
                    mvarShortTooltip += vbCrLf
                    mvarShortTooltip += vbCrLf & My.Resources.CubePlayerLocalization.Z00001_DESCRIPTION & vbCrLf & "-----------------" & vbCrLf
                    ' Long descriptions are cut to their first 500 characters, followed by "...".
                    ' A 620-character description shows characters 1 to 500 and then the ellipsis.
                    ' A description of exactly 500 characters is shown in full.
                    If Description.Length > 500 Then
                        mvarShortTooltip += Description.Substring(0, System.Math.Min(500, Description.Length)) & "..."
                    Else
                        mvarShortTooltip += Description
                    End If
                End If
            End If
            Return mvarShortTooltip
        End Get
    End Property

    ''' <summary>
    ''' Returns the base-class long tooltip field as it is; this class builds no text for it.
    ''' </summary>
    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip.Equals(String.Empty) Then


            End If
            Return mvarLongTooltip
        End Get
    End Property

    Public ReadOnly Property InvisibleHierarchies As Heirarchies
        Get
            If mvarInvisibleHierarchies Is Nothing Then mvarInvisibleHierarchies = New Heirarchies(Me)
            Return mvarInvisibleHierarchies
        End Get
    End Property
End Class
