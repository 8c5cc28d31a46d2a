' Wraps one object from the ADOMD interop server layer (hierarchy, level, member, measure, set,
' KPI and others) and copies the names a query builder needs into fixed fields: object ID,
' dimension, hierarchy, level, first and last level unique names, caption, depth and calculated
' state. Each public constructor first runs the protected default constructor, stores the object,
' sets the ParserObjectEnum kind and then calls the ExtractObjectProperies overload for that type.
' The Object constructor picks the kind from the exact runtime type. After construction only
' AxisIndexEnum can change. IsIncluded and Isvisible read live flags from the stored object on
' every call, and Clone rebuilds a fresh instance from the same object.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class ParserObject
    ''' <summary>
    ''' Set by every public constructor. It is Undefined only when the Object constructor meets a
    ''' runtime type that matches none of its cases.
    ''' </summary>
    Private mvarObjectType As ParserObjectEnum
    ''' <summary>
    ''' No path assigns this for Dimension, KPI or Undefined objects, nor for hierarchies built
    ''' through the typed overload, so ObjectID stays Nothing for those.
    ''' </summary>
    Private mvarObjectID As String
    ''' <summary>
    ''' After extraction this holds only the leading bracketed segment, for example "[Date]" rather
    ''' than "[Date].[Calendar]".
    ''' </summary>
    Private mvarDimensionUniqueName As String
    Private mvarHierarchyUniqueName As String
    Private mvarLevelUniqueName As String
    Private mvarFirstLevelUniqueName As String
    Private mvarLastLevelUniqueName As String
    Private mvarUniqueName As String
    Private mvarDisplayName As String
    ''' <summary>
    ''' The meaning depends on the source type, as described on the LevelDepth property.
    ''' </summary>
    Private mvarLevelDepth As Integer
    ''' <summary>
    ''' True by default. It is cleared for Dimensions, unmatched runtime types and member properties
    ''' whose cube has no measure level. Clone and the measure-group extraction both drop objects
    ''' whose flag is False.
    ''' </summary>
    Private mvarIsValidObject As Boolean
    Private mvarIsCalculated As Boolean
    ''' <summary>
    ''' Filled only for measures that report IsCalculatedMember. Every other source leaves
    ''' String.Empty.
    ''' </summary>
    Private mvarCalculatedExpression As String
    ''' <summary>
    ''' The wrapped object as passed in. IsIncluded, Isvisible and Clone all read it back, so it
    ''' must stay non-Nothing for them to work.
    ''' </summary>
    Private mvarServerObject As Object
    ''' <summary>
    ''' Group name used whenever the source is not a measure, or is a measure that reports no
    ''' MeasureGroup.
    ''' </summary>
    Private mvarMeasureGroupUniqueName As String
    ''' <summary>
    ''' Child wrappers. Only the CPMeasureGroup extraction adds to this, one entry for each valid
    ''' measure.
    ''' </summary>
    Private mvarParserObjects As ParserObjects
    Private mvarAxisIndexEnum As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AxisIndexEnum
    ''' <summary>
    ''' Written only by the measure extraction, and only when the measure's MDXAtAll is non-empty.
    ''' </summary>
    Private mvarMDXAtAll As String = ""
    Private mvarTupleHierarchyUniqueName As String = ""
    Private mvarIsItTuple As Boolean = False

    ''' <summary>
    ''' Shared defaults for every public constructor; each one calls this first through Me.New().
    ''' ObjectID, the first and last level names, UniqueName and DisplayName are not set here, so
    ''' they remain Nothing until an extraction overload assigns them.
    ''' </summary>
    Protected Sub New()
        mvarServerObject = Nothing
        mvarDimensionUniqueName = String.Empty
        mvarHierarchyUniqueName = String.Empty
        mvarLevelUniqueName = String.Empty
        mvarLevelDepth = 0
        mvarIsValidObject = True
        mvarIsCalculated = False
        mvarCalculatedExpression = String.Empty
        mvarMDXAtAll = String.Empty

        mvarMeasureGroupUniqueName = "[Measures].[MeasuresLevel].[Default Group]"
        mvarAxisIndexEnum = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AxisIndexEnum.AxisIndexUndefined
        ' The collection is created for every instance, so ParserObjects is never Nothing even
        ' when nothing is ever added to it.
        mvarParserObjects = New ParserObjects(True, True)
    End Sub


    ''' <summary>
    ''' Dispatches on the exact runtime type with Is, so a subclass of any listed type falls through
    ''' to Case Else and becomes an invalid Undefined object. MyObject must not be Nothing, because
    ''' MyObject.GetType on Nothing throws a NullReferenceException. Unlike the typed Heirarchy
    ''' overload, this path also runs extraction for hierarchies. Clone always comes through here.
    ''' </summary>
    Public Sub New(ByVal MyObject As Object)
        Me.New()
        mvarServerObject = MyObject
        Select Case True

            ' Dimensions get their kind but no extracted names and are flagged invalid, so Clone
            ' returns Nothing for them.
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
                mvarObjectType = ParserObjectEnum.Dimension
                mvarIsValidObject = False
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                mvarObjectType = ParserObjectEnum.Hierarchy
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                mvarObjectType = ParserObjectEnum.Level
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                mvarObjectType = ParserObjectEnum.Member
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                mvarObjectType = ParserObjectEnum.CPMember
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                mvarObjectType = ParserObjectEnum.CPLevel
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
                mvarObjectType = ParserObjectEnum.KPIMember
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                mvarObjectType = ParserObjectEnum.RangeMember
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                mvarObjectType = ParserObjectEnum.TimeMember
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                mvarObjectType = ParserObjectEnum.Measure
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)

            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
                mvarObjectType = ParserObjectEnum.MeasureGroup
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                mvarObjectType = ParserObjectEnum.LocalCalculatedMember
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                mvarObjectType = ParserObjectEnum.LocalCalculatedSet
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                mvarObjectType = ParserObjectEnum.NamedSet
                Dim Myobj As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)
            ' A ParserMemberProperty passed as Object is matched here too, so it gets the same
            ' extraction as through its typed overload.
            Case MyObject.GetType Is GetType(ParserMemberProperty)
                mvarObjectType = ParserObjectEnum.MemberProperty
                Dim Myobj As ParserMemberProperty = MyObject
                If Not (Myobj Is Nothing) Then ExtractObjectProperies(Myobj)

            ' KPI objects stay valid, but nothing is extracted. Every name field keeps its
            ' default, either String.Empty or Nothing.
            Case MyObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI)
                mvarObjectType = ParserObjectEnum.KPI
            Case Else
                mvarObjectType = ParserObjectEnum.Undefined
                mvarIsValidObject = False

        End Select

    End Sub

    ''' <summary>
    ''' Same result as the Dimension case of the Object constructor: the kind is recorded, no names
    ''' are read and the object is invalid.
    ''' </summary>
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.Dimension
        mvarIsValidObject = False
    End Sub
    ''' <summary>
    ''' Stores the hierarchy and keeps it valid without calling extraction, so the names and
    ''' LevelDepth stay at their defaults. The Object constructor, and therefore Clone, does extract
    ''' them.
    ''' </summary>
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.Hierarchy
        mvarIsValidObject = True
    End Sub
    ''' <summary>
    ''' This and each later typed overload repeat the matching Object-constructor case but bind at
    ''' compile time. Passing Nothing reaches an extraction overload whose first line reads a
    ''' property of it, which throws.
    ''' </summary>
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.Level
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.Member
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.CPMember
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.CPLevel
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.KPIMember
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.RangeMember
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.TimeMember
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.Measure
        ExtractObjectProperies(MyObject)

    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.MeasureGroup
        ExtractObjectProperies(MyObject)

    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.LocalCalculatedMember
        ExtractObjectProperies(MyObject)

    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.LocalCalculatedSet
        ExtractObjectProperies(MyObject)

    End Sub
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.NamedSet
        ExtractObjectProperies(MyObject)
    End Sub
    Public Sub New(ByVal MyObject As ParserMemberProperty)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.MemberProperty
        ExtractObjectProperies(MyObject)
    End Sub
    ''' <summary>
    ''' Same as the KPI case of the Object constructor: valid, with no extraction.
    ''' </summary>
    Public Sub New(ByVal MyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPI)
        Me.New()
        mvarServerObject = MyObject
        mvarObjectType = ParserObjectEnum.KPI
    End Sub
    ''' <summary>
    ''' LevelUniqueName is cleared because a hierarchy is not a level. The first and last level
    ''' names come from the two ends of the Levels collection, or are empty when it has no levels.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyH As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
        mvarObjectID = MyH.ObjectID
        mvarDimensionUniqueName = MyH.DimensionUniqueName
        mvarHierarchyUniqueName = MyH.UniqueName
        mvarLevelUniqueName = ""
        If MyH.Levels.Count > 0 Then
            mvarFirstLevelUniqueName = MyH.Levels(0).UniqueName
            mvarLastLevelUniqueName = MyH.Levels(MyH.Levels.Count - 1).UniqueName
        Else
            mvarFirstLevelUniqueName = ""
            mvarLastLevelUniqueName = ""
        End If

        ' InStr gives the 1-based position of the first "].[", and Left keeps everything up to and
        ' including the closing bracket before it. For "[Date].[Calendar]" the match is at 6 and
        ' Left returns "[Date]". "[A].[B].[C]" gives "[A]", and a name without "].[" such as
        ' "[Measures]" is kept whole. The same step follows every extraction below.
        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        ' Here LevelDepth is the number of levels rather than a depth: a hierarchy with three
        ' levels gives 3.
        mvarLevelDepth = MyH.Levels.Count
        mvarDisplayName = MyH.Caption
        mvarUniqueName = MyH.UniqueName
    End Sub
    ''' <summary>
    ''' Level information comes from the cube's measure level, reached through the property's own
    ''' level, not from that level itself. When the cube has no measure level, the object is marked
    ''' invalid and extraction stops. The dimension, hierarchy and level names then stay at their
    ''' defaults, and UniqueName and DisplayName stay Nothing.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As ParserMemberProperty)

        mvarObjectID = MyMember.ObjectID

        Dim MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
        MyLevel = MyMember.Level.Cube.MeasureLevel

        If MyLevel Is Nothing Then
            mvarIsValidObject = False
            Exit Sub
        End If

        mvarDimensionUniqueName = MyLevel.DimensionUniqueName
        mvarHierarchyUniqueName = MyLevel.HierarchyUniqueName
        mvarLevelUniqueName = MyLevel.UniqueName
        mvarFirstLevelUniqueName = MyLevel.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyLevel.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyLevel.Depth
        ' Member properties are always flagged calculated, whatever their source.
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Name
        ' UniqueName is read through the property's default indexed member with the key Name plus
        ' " (MP)", for example "Color (MP)" for a property named "Color". DisplayName must be
        ' assigned first because the key is built from it.
        mvarUniqueName = MyMember(mvarDisplayName & " (MP)")

    End Sub
    ''' <summary>
    ''' All names and the depth come straight from the level, and UniqueName ends up equal to
    ''' LevelUniqueName.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
        mvarObjectID = MyLevel.ObjectID
        mvarDimensionUniqueName = MyLevel.DimensionUniqueName
        mvarHierarchyUniqueName = MyLevel.HierarchyUniqueName
        mvarLevelUniqueName = MyLevel.UniqueName
        mvarFirstLevelUniqueName = MyLevel.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyLevel.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyLevel.Depth
        mvarDisplayName = MyLevel.Caption
        mvarUniqueName = MyLevel.UniqueName
    End Sub
    ''' <summary>
    ''' Names come from the member's level, while the depth comes from the member's own LevelDepth.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.LevelDepth
        ' IsCalculated changes here only when the server reports a calculated member; otherwise it
        ' keeps its default False.
        If MyMember.IsCalculatedMember Then
            mvarIsCalculated = True
        End If
        mvarDisplayName = MyMember.MemberCaption
        mvarUniqueName = MyMember.UniqueName
    End Sub
    ''' <summary>
    ''' Level names and depth come from the Parent member's level rather than from the CPMember
    ''' itself, so Parent must be set. CPMembers are always flagged calculated.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Parent.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Parent.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Parent.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Parent.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Parent.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.Parent.LevelDepth
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Caption
        mvarUniqueName = MyMember.UniqueName

        ' Only the CPOption_Item option marks the object as a tuple and records the tuple
        ' hierarchy names. All other options leave IsItTuple False and
        ' TupleHierarchyUniqueName empty.
        If MyMember.CPMemberOption = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember.CPOption.CPOption_Item Then
            mvarIsItTuple = True

            mvarTupleHierarchyUniqueName = MyMember.TupleHierarchiesUN
        End If
    End Sub
    ''' <summary>
    ''' Names and depth come from the wrapped Level, while the caption and unique name are the
    ''' CPLevel's own. It is always flagged calculated.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.Level.Depth
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Caption

        mvarUniqueName = MyMember.UniqueName
    End Sub
    ''' <summary>
    ''' All level names are fixed to the Measures dimension. "[Measures]" contains no "].[", so the
    ''' truncation below leaves it unchanged. The depth is 0 and IsCalculated stays False.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyKPI As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.KPIMember)
        mvarObjectID = MyKPI.ObjectID
        mvarDimensionUniqueName = "[Measures]"
        mvarHierarchyUniqueName = "[Measures]"
        mvarLevelUniqueName = "[Measures].[MeasuresLevel]"
        mvarFirstLevelUniqueName = "[Measures].[MeasuresLevel]"
        mvarLastLevelUniqueName = "[Measures].[MeasuresLevel]"

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = 0
        mvarDisplayName = MyKPI.Caption
        mvarUniqueName = MyKPI.UniqueName
    End Sub
    ''' <summary>
    ''' Names and depth come from the member's level. Range members are not flagged calculated.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.Level.Depth
        mvarDisplayName = MyMember.Caption
        mvarUniqueName = MyMember.UniqueName
    End Sub
    ''' <summary>
    ''' Names and depth come from the member's level. Time members are not flagged calculated.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.Level.Depth
        mvarDisplayName = MyMember.Caption
        mvarUniqueName = MyMember.UniqueName
    End Sub
    ''' <summary>
    ''' Names come from the member's own Level, but LevelDepth comes from its ParentMember's level,
    ''' so both must be set. It is always flagged calculated, and DisplayName uses Name rather than
    ''' a caption.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMember.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMember.Level.UniqueName
        mvarFirstLevelUniqueName = MyMember.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMember.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMember.ParentMember.Level.Depth
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Name
        mvarUniqueName = MyMember.UniqueName
    End Sub
    ''' <summary>
    ''' A set is tied to a hierarchy, not a level, so the three level names are empty and the depth
    ''' is 0. The dimension name is read from Dimension.UniqueName and then truncated as usual.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
        mvarObjectID = MyMember.ObjectID
        mvarDimensionUniqueName = MyMember.Dimension.UniqueName
        mvarHierarchyUniqueName = MyMember.Heirarchy.UniqueName
        mvarLevelUniqueName = ""
        mvarFirstLevelUniqueName = ""
        mvarLastLevelUniqueName = ""

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = 0
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Name
        mvarUniqueName = MyMember.UniqueName

    End Sub
    ''' <summary>
    ''' Only the first entry of Heirarchies decides the dimension and hierarchy. When Heirarchies is
    ''' Nothing, both keep String.Empty from the default constructor, and InStr on an empty string
    ''' returns 0, so the truncation does nothing.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMember As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
        mvarObjectID = MyMember.ObjectID
        If Not MyMember.Heirarchies Is Nothing Then
            mvarDimensionUniqueName = CType(MyMember.Heirarchies(0),  _
                            Heirarchy).Dimension.UniqueName
            mvarHierarchyUniqueName = CType(MyMember.Heirarchies(0), _
                            Heirarchy).UniqueName
        End If

        mvarLevelUniqueName = ""
        mvarFirstLevelUniqueName = ""
        mvarLastLevelUniqueName = ""

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = 0
        mvarIsCalculated = True
        mvarDisplayName = MyMember.Name
        mvarUniqueName = MyMember.UniqueName

    End Sub
    ''' <summary>
    ''' The group name and MDXAtAll replace their defaults only when the server supplies a value. A
    ''' measure without a group therefore reports "[Measures].[MeasuresLevel].[Default Group]", and
    ''' one with an empty MDXAtAll keeps String.Empty.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
        mvarObjectID = MyMeasure.ObjectID
        mvarDimensionUniqueName = MyMeasure.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMeasure.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMeasure.Level.UniqueName
        mvarFirstLevelUniqueName = MyMeasure.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMeasure.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMeasure.Level.Depth
        If MyMeasure.IsCalculatedMember Then
            mvarIsCalculated = True
            mvarCalculatedExpression = MyMeasure.MemberExpression
        End If
        mvarDisplayName = MyMeasure.MemberCaption
        mvarUniqueName = MyMeasure.UniqueName
        If Not MyMeasure.MeasureGroup Is Nothing Then
            mvarMeasureGroupUniqueName = MyMeasure.MeasureGroup.UniqueName
        End If
        If Not MyMeasure.MDXAtAll = "" Then
            mvarMDXAtAll = MyMeasure.MDXAtAll
        End If
    End Sub
    ''' <summary>
    ''' Copies the group's level names, then wraps each of its measures as a child ParserObject. The
    ''' two early exits come after all names are set, so a group with no measures or a Nothing
    ''' Measures collection is still complete but has an empty ParserObjects.
    ''' </summary>
    Private Sub ExtractObjectProperies(ByVal MyMeasureGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
        mvarObjectID = MyMeasureGroup.ObjectID
        mvarDimensionUniqueName = MyMeasureGroup.Level.DimensionUniqueName
        mvarHierarchyUniqueName = MyMeasureGroup.Level.HierarchyUniqueName
        mvarLevelUniqueName = MyMeasureGroup.Level.UniqueName
        mvarFirstLevelUniqueName = MyMeasureGroup.Level.FirstLevel.UniqueName
        mvarLastLevelUniqueName = MyMeasureGroup.Level.LastLevel.UniqueName

        Dim LastPos As Integer = InStr(1, mvarDimensionUniqueName, "].[", CompareMethod.Text)
        If LastPos > 0 Then
            mvarDimensionUniqueName = Left(mvarDimensionUniqueName, LastPos)
        End If
        mvarLevelDepth = MyMeasureGroup.Level.Depth
        mvarDisplayName = MyMeasureGroup.Name
        mvarUniqueName = MyMeasureGroup.UniqueName
        If MyMeasureGroup.Measures Is Nothing Then Exit Sub
        If MyMeasureGroup.Measures.Count <= 0 Then Exit Sub

        Dim MyMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Dim MyParserObject As ParserObject
        ' MyMeasure is typed as Measure, so the typed Measure constructor runs, not the late-bound
        ' Object overload. Invalid children are skipped, the same filter Clone applies.
        For Each MyMeasure In MyMeasureGroup.Measures
            MyParserObject = New ParserObject(MyMeasure)
            If MyParserObject.IsValidObject Then mvarParserObjects.Add(MyParserObject)
        Next
    End Sub
    ''' <summary>
    ''' Read live from the server object on every call, not cached at construction. The match is by
    ''' exact runtime type. Dimension, KPI, KPIMember, ParserMemberProperty and any unmatched type
    ''' report True. ServerObject must be non-Nothing; the typed Dimension, Heirarchy and KPI
    ''' constructors accept Nothing, and MyO.GetType then throws here.
    ''' </summary>
    Public ReadOnly Property IsIncluded() As Boolean
        Get
            Dim MyO As Object = mvarServerObject
            Select Case True
                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).IsIncluded

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup).IsIncluded

                Case Else
                    Return True
            End Select

        End Get

    End Property
    ''' <summary>
    ''' Covers fewer types than IsIncluded. Member, Level, Heirarchy, CPMeasureGroup, Dimension,
    ''' KPI, KPIMember and member properties all reach Case Else and report True without asking the
    ''' object. The same non-Nothing requirement as IsIncluded applies.
    ''' </summary>
    Public ReadOnly Property Isvisible() As Boolean
        Get
            Dim MyO As Object = mvarServerObject
            Select Case True


                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMember).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPLevel).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.TimeMember).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).IsVisible

                Case MyO.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet)
                    Return CType(MyO, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet).IsVisible

                Case Else
                    Return True
            End Select

        End Get

    End Property

    ''' <summary>
    ''' The only settable property. It stays AxisIndexUndefined until a caller assigns an axis, and
    ''' Clone carries it to the new instance. Children in ParserObjects keep their own value, which
    ''' is never set from here.
    ''' </summary>
    Public Property AxisIndexEnum() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AxisIndexEnum
        Get
            Return mvarAxisIndexEnum
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AxisIndexEnum)
            mvarAxisIndexEnum = Value
        End Set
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
    ''' Already truncated to the first bracketed segment, so "[Date].[Calendar]" is reported as
    ''' "[Date]".
    ''' </summary>
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            Return mvarDimensionUniqueName
        End Get
    End Property
    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            Return mvarHierarchyUniqueName
        End Get
    End Property

    ''' <summary>
    ''' Empty unless the object was built from a CPMember with the CPOption_Item option.
    ''' </summary>
    Public ReadOnly Property TupleHierarchyUniqueName() As String
        Get
            Return mvarTupleHierarchyUniqueName
        End Get
    End Property


    Public ReadOnly Property IsItTuple() As Boolean
        Get
            Return mvarIsItTuple
        End Get
    End Property
    ''' <summary>
    ''' Empty for hierarchies, sets, KPI members, Dimensions and KPIs. It comes from the source's
    ''' level in every other case.
    ''' </summary>
    Public ReadOnly Property LevelUniqueName() As String
        Get
            Return mvarLevelUniqueName
        End Get
    End Property
    ''' <summary>
    ''' Nothing for Dimensions, KPIs, Undefined objects and typed-overload hierarchies, because no
    ''' path assigns it for them. It is String.Empty for sets and for hierarchies with no levels.
    ''' </summary>
    Public ReadOnly Property FirstLevelUniqueName() As String
        Get
            Return mvarFirstLevelUniqueName
        End Get
    End Property
    Public ReadOnly Property LastLevelUniqueName() As String
        Get
            Return mvarLastLevelUniqueName
        End Get
    End Property

    ''' <summary>
    ''' For member properties this is the indexed lookup result, not a server unique name. It is
    ''' Nothing wherever no extraction ran.
    ''' </summary>
    Public ReadOnly Property UniqueName() As String
        Get
            Return mvarUniqueName
        End Get
    End Property
    Public ReadOnly Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
    End Property
    Public ReadOnly Property IsValidObject() As Boolean
        Get
            Return mvarIsValidObject
        End Get
    End Property
    ''' <summary>
    ''' The meaning varies by source: the level count for hierarchies, the member's LevelDepth for
    ''' members, the parent's value for CPMember and LocalCalculatedMember, the level depth for
    ''' levels and most members, and 0 for sets and KPI members.
    ''' </summary>
    Public ReadOnly Property LevelDepth() As Integer
        Get
            Return mvarLevelDepth
        End Get
    End Property
    Public ReadOnly Property IsCalculated() As Boolean
        Get
            Return mvarIsCalculated
        End Get
    End Property
    ''' <summary>
    ''' Never Nothing, and filled only for measure groups, with one wrapper for each valid measure.
    ''' </summary>
    Public ReadOnly Property ParserObjects() As ParserObjects
        Get
            Return mvarParserObjects
        End Get
    End Property
    Public ReadOnly Property ServerObject() As Object
        Get
            Return mvarServerObject
        End Get
    End Property
    ''' <summary>
    ''' Reports the default group name for every type except measures that name their own group.
    ''' </summary>
    Public ReadOnly Property MeasureGroupUniqueName() As String
        Get
            Return mvarMeasureGroupUniqueName
        End Get
    End Property
    ''' <summary>
    ''' Runs the Object constructor again on the stored server object, so every field is extracted
    ''' anew from the object's current state rather than copied. AxisIndexEnum is the only value
    ''' carried over. Returns Nothing when there is no server object or when the rebuilt instance is
    ''' invalid, as for Dimensions, unmatched types and member properties without a measure level.
    ''' For a hierarchy created through the typed overload, the clone has names filled in that the
    ''' original lacks.
    ''' </summary>
    Public Function Clone() As ParserObject
        Dim MyParserObject As ParserObject = Nothing
        If Not Me.ServerObject Is Nothing Then
            MyParserObject = New ParserObject(Me.ServerObject)
            MyParserObject.AxisIndexEnum = mvarAxisIndexEnum
        End If
        If MyParserObject Is Nothing Then Return Nothing
        If MyParserObject.IsValidObject Then Return MyParserObject
        Return Nothing
    End Function
End Class
