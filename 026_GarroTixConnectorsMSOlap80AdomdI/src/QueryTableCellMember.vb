' Represents one member placed on an axis of a query result grid. It holds the member's names,
' caption, grid position and a reference to its level, and reads hierarchy, dimension, cube and
' server details through that level on demand. Tooltip text and the parent unique name and caption
' are worked out on first read and cached in fields. The parent values come from splitting the
' member's bracketed unique name. ExtractFullName builds a caption path, first through the level's
' own method and otherwise through an MDX Ancestor query on the selected cube. AddMemberProperty
' copies in member properties from an ADOMD member only when the level declares them.
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Strings

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Public Class QueryTableCellMember
    Implements IDisposable

#Region "Variables"
    Private mvarName As String
    Private mvarUniqueName As String
    Private mvarCaption As String
    Private mvarParentUniqueName As String
    Private mvarParentCaption As String
    ''' <summary>
    ''' Stored and returned as given; nothing in this class computes it.
    ''' </summary>
    Private mvarChildCount As Long
    Private mvarFullName As String
    Private mvarLevel As Level
    Private mvarTag As Object
    ''' <summary>
    ''' Stays AxisIndexUndefined until a caller assigns the axis through TableAxisIndex.
    ''' </summary>
    Private mvarTableAxisIndex As TableAxisIndexEnum
    Private mvarRow As Integer
    Private mvarColumn As Integer
    ''' <summary>
    ''' Kept apart from mvarRow and mvarColumn and only read or written through CurrentRow and
    ''' CurrentColumn.
    ''' </summary>
    Private mvarCurrentRow As Integer
    Private mvarCurrentColumn As Integer
    ''' <summary>
    ''' Both tooltip fields are caches: an empty value means the text has not been built yet, and
    ''' the getters fill them on first read.
    ''' </summary>
    Private mvarLongTooltip As String
    Private mvarShortTooltip As String
    Private mvarSource As Object
    ''' <summary>
    ''' Given at construction and never replaced; ShortTooltip and ExtractFullName check it for
    ''' Nothing before using it.
    ''' </summary>
    Private mvarQueryResult As QueryResult
    ''' <summary>
    ''' Created on first access by the QueryMemberProperties getter, so readers of that property
    ''' never receive Nothing.
    ''' </summary>
    Private mvarQueryMemberProperties As QueryMemberProperties

    Private mvarMemberIsPlaceholder As Boolean   'Used to flag if a pseudo member is a placeholder or not
#End Region

#Region "Constructors"
    ''' <summary>
    ''' Every string starts empty and row, column and current position start at -1, meaning "not
    ''' placed in the grid yet". The empty parent and tooltip fields make the lazy getters compute
    ''' those values on first read. The level may be Nothing only for measure-style members; most
    ''' level-based properties read through it directly.
    ''' </summary>
    Private Sub New(ByRef MyQueryResult As QueryResult, ByRef MyLevel As Level)
        MyBase.New()
        mvarLevel = MyLevel
        mvarName = ""
        mvarUniqueName = ""
        mvarCaption = ""
        mvarParentUniqueName = ""
        mvarParentCaption = ""
        mvarFullName = ""
        mvarChildCount = 0
        mvarRow = -1
        mvarColumn = -1
        mvarCurrentRow = -1
        mvarCurrentColumn = -1
        mvarLongTooltip = ""
        mvarShortTooltip = ""
        mvarMemberIsPlaceholder = False
        mvarTableAxisIndex = TableAxisIndexEnum.AxisIndexUndefined
        mvarQueryResult = MyQueryResult
    End Sub
#End Region

#Region "Properties"
    Public ReadOnly Property QueryResult() As QueryResult
        Get
            QueryResult = mvarQueryResult
        End Get
    End Property

    ''' <summary>
    ''' Built once and cached. Measure members, and members with no level, show the query's max,
    ''' average and min for the measure whose key equals this UniqueName. Other members show level
    ''' depth, level caption and hierarchy or dimension instead. Member properties are appended for
    ''' non-measure levels only. Properties added after the first read are not shown, because the
    ''' cache is not rebuilt.
    ''' </summary>
    Public ReadOnly Property ShortTooltip() As String
        Get
            Dim mvarQueryMember As QueryMeasure
            Dim mvarMemberProperty As QueryMemberProperty

            If mvarShortTooltip = "" Then
                mvarShortTooltip = "Caption           : " & Me.Caption & vbCrLf
                If Me.Level Is Nothing OrElse Me.Level.IsMeasureLevel Then
                    If Not (Me.QueryResult Is Nothing) Then
                        ' The measure lookup is done only when the query result exists and has at
                        ' least one measure, so an empty result gives a caption-only tooltip.
                        If Not (Me.QueryResult.QueryMeasures Is Nothing) AndAlso Me.QueryResult.QueryMeasures.Count > 0 Then
                            mvarQueryMember = Nothing
                            mvarQueryMember = Me.QueryResult.QueryMeasures.Item(Me.UniqueName)
                            If Not (mvarQueryMember Is Nothing) Then
                                ' -1.0E+30 for the max and +1.0E+30 for the min are treated as "no
                                ' value recorded". Each line is written only when its bound
                                ' differs from that value, and the average only when both differ.
                                ' For example, max 1234.5 with min still at 1.0E+30 yields just a
                                ' Max line formatted with two decimals and digit grouping, such as
                                ' 1,234.50.
                                If mvarQueryMember.MeasureMaxValue <> -1.0E+30 Then
                                    mvarShortTooltip = mvarShortTooltip & "Max Value       : " & FormatNumber(mvarQueryMember.MeasureMaxValue, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                                End If
                                If mvarQueryMember.MeasureMaxValue <> -1.0E+30 AndAlso mvarQueryMember.MeasureMinValue <> 1.0E+30 Then
                                    mvarShortTooltip = mvarShortTooltip & "Avg Value       : " & FormatNumber(mvarQueryMember.MeasureAverageValue, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                                End If
                                If mvarQueryMember.MeasureMinValue <> 1.0E+30 Then
                                    mvarShortTooltip = mvarShortTooltip & "Min Value        : " & FormatNumber(mvarQueryMember.MeasureMinValue, 2, TriState.True, TriState.False, TriState.True) & vbCrLf
                                End If
                            End If
                        End If
                    End If
                Else
                    ' Reached only when Level is set and is not a measure level. The total is the
                    ' hierarchy's level count minus one. With four levels and depth 2 this reads
                    ' "2 of 3".
                    Me.mvarShortTooltip = Me.mvarShortTooltip & "Level Depth    : " & Me.LevelDepth & " of " & (Me.Level.Heirarchy.Levels.Count - 1).ToString() & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & "Level Caption : " & Me.LevelCaption & vbCrLf
                End If

                If Not (Me.Level Is Nothing) Then
                    ' When the dimension and hierarchy unique names differ, both names are listed;
                    ' when they are the same, only the dimension is shown. Neither line ends with
                    ' a line break, so any following block must start with its own vbCrLf.
                    If Me.DimensionUniqueName <> Me.HierarchyUniqueName Then
                        mvarShortTooltip = mvarShortTooltip & "Hierarchy        : " & Me.HeirarchyName & vbCrLf
                        mvarShortTooltip = mvarShortTooltip & "Dimension       : " & Me.DimensionName
                    Else
                        mvarShortTooltip = mvarShortTooltip & "Dimension       : " & Me.DimensionName
                    End If
                End If
                ' OrElse short-circuits, so QueryMemberProperties, which creates the collection on
                ' first touch, is not read when the level is missing or is the measure level.
                If Me.Level Is Nothing OrElse Me.Level.IsMeasureLevel OrElse Me.QueryMemberProperties.Count <= 0 Then
                    'do nothing
                Else
                    mvarShortTooltip = mvarShortTooltip & vbCrLf
                    mvarShortTooltip = mvarShortTooltip & "-----------Member Properties : ------------------"

                    ' Each property adds a "Name : Value" line. A property whose value was never
                    ' set contributes only its name and the separator.
                    For Each mvarMemberProperty In Me.QueryMemberProperties
                        mvarShortTooltip = mvarShortTooltip & vbCrLf
                        mvarShortTooltip = mvarShortTooltip & mvarMemberProperty.Name & " : " & mvarMemberProperty.Value
                    Next
                End If
            End If
            ShortTooltip = mvarShortTooltip
        End Get
    End Property
    ''' <summary>
    ''' Cached like ShortTooltip. Unlike ShortTooltip, every line after Caption and Unique Name
    ''' reads through the level, so the level must be set before this is read.
    ''' </summary>
    Public ReadOnly Property LongTooltip() As String
        Get
            If mvarLongTooltip = "" Then
                mvarLongTooltip = "Caption : " & Me.Caption & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Unique Name : " & Me.UniqueName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Level Name : " & Me.LevelName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Level Depth : " & Me.LevelDepth & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Level Caption : " & Me.LevelCaption & vbCrLf

                mvarLongTooltip = mvarLongTooltip & "Hierarchy : " & Me.HeirarchyName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Hierarchy Unique Name : " & Me.HierarchyUniqueName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Dimension : " & Me.DimensionName & vbCrLf
                mvarLongTooltip = mvarLongTooltip & "Dimension Unique Name : " & Me.DimensionUniqueName
            End If
            LongTooltip = mvarLongTooltip
        End Get
    End Property
    Public Property Source() As Object
        Get
            Source = mvarSource
        End Get
        Set(ByVal Value As Object)
            mvarSource = Value
        End Set
    End Property
    Public Property Row() As Integer
        Get
            Row = mvarRow
        End Get
        Set(ByVal Value As Integer)
            mvarRow = Value
        End Set
    End Property
    Public Property Column() As Integer
        Get
            Column = mvarColumn
        End Get
        Set(ByVal Value As Integer)
            mvarColumn = Value
        End Set
    End Property
    Public Property CurrentRow() As Integer
        Get
            CurrentRow = mvarCurrentRow
        End Get
        Set(ByVal value As Integer)
            mvarCurrentRow = value
        End Set
    End Property

    Public Property CurrentColumn() As Integer
        Get
            CurrentColumn = mvarCurrentColumn
        End Get
        Set(ByVal value As Integer)
            mvarCurrentColumn = value
        End Set
    End Property

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            TableAxisIndex = mvarTableAxisIndex
        End Get
        Set(ByVal Value As TableAxisIndexEnum)
            mvarTableAxisIndex = Value
        End Set
    End Property
    Public Overridable Property Tag() As Object
        Get
            Tag = mvarTag
        End Get
        Set(ByVal Value As Object)
            mvarTag = Value
        End Set
    End Property

    Public Overridable Property FullName() As String
        Get
            FullName = mvarFullName
        End Get
        Set(ByVal Value As String)
            mvarFullName = Value
        End Set
    End Property

    Public Overridable Property Name() As String
        Get
            Name = mvarName
        End Get
        Set(ByVal Value As String)
            mvarName = Value
        End Set
    End Property

    Public Overridable Property UniqueName() As String
        Get
            UniqueName = mvarUniqueName
        End Get
        Set(ByVal Value As String)
            mvarUniqueName = Value
        End Set
    End Property


    Public Overridable Property Caption() As String
        Get
            Caption = mvarCaption
        End Get
        Set(ByVal Value As String)
            mvarCaption = Value
        End Set
    End Property


    ''' <summary>
    ''' A level depth of 0 always yields an empty string, even if a value was assigned through the
    ''' setter. At deeper levels, an assigned non-empty value is returned as is; otherwise the value
    ''' is derived once from UniqueName and cached.
    ''' </summary>
    Public Overridable Property ParentUniqueName() As String
        Get
            ' Reading LevelDepth dereferences the level, so this getter needs a non-null level.
            If LevelDepth = 0 Then
                ParentUniqueName = ""
            Else
                If mvarParentUniqueName = "" Then ExtractParentMemberUniqueName()
                ParentUniqueName = mvarParentUniqueName
            End If
        End Get
        Set(ByVal Value As String)
            mvarParentUniqueName = Value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rules as ParentUniqueName: empty at depth 0, otherwise an assigned value or
    ''' one extracted lazily from UniqueName.
    ''' </summary>
    Public Overridable Property ParentCaption() As String
        Get
            If LevelDepth = 0 Then
                ParentCaption = ""
            Else
                If mvarParentCaption = "" Then ExtractParentMemberCaption()
                ParentCaption = mvarParentCaption
            End If
        End Get
        Set(ByVal Value As String)
            mvarParentCaption = Value
        End Set
    End Property
    Public Overridable Property ChildCount() As Long
        Get
            ChildCount = mvarChildCount
        End Get
        Set(ByVal Value As Long)
            mvarChildCount = Value
        End Set
    End Property
    Public Overridable ReadOnly Property Level() As Level
        Get
            Level = mvarLevel
        End Get
    End Property
    ''' <summary>
    ''' Reached by going from the level to its server; it fails if the level is Nothing.
    ''' </summary>
    Public Overridable ReadOnly Property ServerType() As OlapServerType
        Get
            ServerType = Me.Server.ServerType
        End Get
    End Property
    Public Overridable ReadOnly Property Heirarchy() As Heirarchy
        Get
            Heirarchy = mvarLevel.Heirarchy
        End Get
    End Property
    Public Overridable ReadOnly Property Cube() As Cube
        Get
            Cube = mvarLevel.Cube
        End Get
    End Property
    Public Overridable ReadOnly Property Database() As Database
        Get
            Database = mvarLevel.Database
        End Get
    End Property
    Public Overridable ReadOnly Property Server() As Server.Server
        Get
            Server = mvarLevel.Server
        End Get
    End Property
    Public Overridable ReadOnly Property Client() As Client
        Get
            Client = mvarLevel.Client
        End Get
    End Property

    Public Overridable ReadOnly Property LevelDepth() As Integer
        Get
            LevelDepth = mvarLevel.Depth
        End Get
    End Property

    ''' <summary>
    ''' Returns the level's UniqueName, the same value as LevelUniqueName, not a separate display
    ''' name.
    ''' </summary>
    Public Overridable ReadOnly Property LevelName() As String
        Get
            LevelName = mvarLevel.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property LevelCaption() As String
        Get
            LevelCaption = mvarLevel.Caption
        End Get
    End Property

    Public Overridable ReadOnly Property LevelUniqueName() As String
        Get
            LevelUniqueName = mvarLevel.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property DimensionName() As String
        Get
            DimensionName = mvarLevel.Dimension.Name
        End Get
    End Property

    Public Overridable ReadOnly Property HeirarchyName() As String
        Get
            HeirarchyName = mvarLevel.Heirarchy.Name
        End Get
    End Property
    Public Overridable ReadOnly Property DimensionUniqueName() As String
        Get
            DimensionUniqueName = mvarLevel.Dimension.UniqueName
        End Get
    End Property

    Public Overridable ReadOnly Property HierarchyUniqueName() As String
        Get
            HierarchyUniqueName = mvarLevel.Heirarchy.UniqueName
        End Get
    End Property

    ''' <summary>
    ''' Creates the collection on first use so that AddMemberProperty and the tooltip can add to it
    ''' or enumerate it without a null check.
    ''' </summary>
    Public ReadOnly Property QueryMemberProperties() As QueryMemberProperties
        Get
            If mvarQueryMemberProperties Is Nothing Then
                mvarQueryMemberProperties = New QueryMemberProperties
            End If
            Return mvarQueryMemberProperties
        End Get
    End Property
    Public Property MemberIsPlaceholder() As Boolean
        Get
            MemberIsPlaceholder = mvarMemberIsPlaceholder
        End Get
        Set(ByVal Value As Boolean)
            mvarMemberIsPlaceholder = Value
        End Set
    End Property
#End Region

#Region "Methods"
    ''' <summary>
    ''' Derives the parent's unique name by splitting UniqueName into its bracketed parts and
    ''' rejoining all but the last part. The result is stored in mvarParentUniqueName for the
    ''' ParentUniqueName getter. Only "[", ".[" and "]" are stripped, so any other characters inside
    ''' a part are kept.
    ''' </summary>
    Protected Overridable Sub ExtractParentMemberUniqueName()
        Dim strUniqueNameArray() As String
        Dim strUniqueNamePartArray() As String
        Dim mvarStringCollection As StringCollection
        Dim mvarLastUniqueName As String
        Dim strUniqueName As String
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer
        Dim M As Integer

        'Instantiate local variables
        mvarStringCollection = New StringCollection
        strUniqueName = Me.UniqueName

        ' A trailing ".DATAMEMBER" is cut off together with the "]" just before it. Left keeps the
        ' text up to two characters before the match, so the name then splits the same way as an
        ' ordinary member name.
        If Right(strUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            J = InStr(strUniqueName, ".DATAMEMBER")
            strUniqueName = Left(strUniqueName, J - 2)
        End If

        ' Splitting on "]" turns "[Date].[Calendar].[2004].[Q1]" into "[Date", ".[Calendar",
        ' ".[2004", ".[Q1" and a trailing empty string. The empty entry is skipped by the test
        ' below.
        strUniqueNameArray = strUniqueName.Split("]"c)
        M = strUniqueNameArray.GetLowerBound(0)
        K = strUniqueNameArray.GetUpperBound(0)
        For J = M To K
            If strUniqueNameArray(J) <> "" Then
                ' ".[" is removed before "[", so ".[Calendar" becomes "Calendar" and the
                ' separating dot is not left behind.
                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace(".[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("]", "")

                ' The part no longer contains "]", so this split returns the cleaned part as its
                ' single element, and that element is what gets added to the collection.
                strUniqueNamePartArray = strUniqueNameArray(J).Split("]"c)
                If strUniqueNamePartArray.Length > 0 Then
                    L = strUniqueNamePartArray.GetLowerBound(0)
                    M = strUniqueNamePartArray.GetUpperBound(0)
                    For K = L To M
                        If strUniqueNamePartArray(K) <> "" Then
                            strUniqueNamePartArray(K) = _
                            strUniqueNamePartArray(K).Replace(".[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("]", "")
                            mvarStringCollection.Add(strUniqueNamePartArray(K))
                        End If
                    Next
                Else
                    mvarStringCollection.Add(strUniqueNameArray(J))
                End If
            End If
        Next

        ' Joins parts 0 through Count-2 with "].[" and wraps the result in brackets. With Date,
        ' Calendar, 2004 and Q1 this gives "[Date].[Calendar].[2004]". A single-part name runs the
        ' loop zero times and yields "[]"; ParentUniqueName avoids calling this at depth 0.
        If mvarStringCollection.Count > 0 Then
            mvarLastUniqueName = ""
            For J = 0 To mvarStringCollection.Count - 2
                If J < mvarStringCollection.Count - 2 Then
                    mvarLastUniqueName = mvarLastUniqueName & mvarStringCollection.Item(J) & "].["
                Else
                    mvarLastUniqueName = mvarLastUniqueName & mvarStringCollection.Item(J)
                End If
            Next

            mvarLastUniqueName = "[" & mvarLastUniqueName & "]"
            mvarParentUniqueName = mvarLastUniqueName
        Else
            mvarParentUniqueName = ""
        End If

    End Sub

    ''' <summary>
    ''' Splits UniqueName exactly as ExtractParentMemberUniqueName does, then takes the
    ''' second-to-last cleaned part as the parent caption. "[Date].[Calendar].[2004].[Q1]" gives
    ''' "2004". The value comes from the unique name text, not from a caption returned by the
    ''' server.
    ''' </summary>
    Protected Overridable Sub ExtractParentMemberCaption()
        Dim strUniqueNameArray() As String
        Dim strUniqueNamePartArray() As String
        Dim mvarStringCollection As StringCollection
        Dim strUniqueName As String
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer
        Dim M As Integer

        'Instantiate local variables
        mvarStringCollection = New StringCollection
        strUniqueName = Me.UniqueName

        If Right(strUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            J = InStr(strUniqueName, ".DATAMEMBER")
            strUniqueName = Left(strUniqueName, J - 2)
        End If

        strUniqueNameArray = strUniqueName.Split("]"c)
        M = strUniqueNameArray.GetLowerBound(0)
        K = strUniqueNameArray.GetUpperBound(0)
        For J = M To K
            If strUniqueNameArray(J) <> "" Then
                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace(".[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("]", "")

                strUniqueNamePartArray = strUniqueNameArray(J).Split("]"c)
                If strUniqueNamePartArray.Length > 0 Then
                    L = strUniqueNamePartArray.GetLowerBound(0)
                    M = strUniqueNamePartArray.GetUpperBound(0)
                    For K = L To M
                        If strUniqueNamePartArray(K) <> "" Then
                            strUniqueNamePartArray(K) = _
                            strUniqueNamePartArray(K).Replace(".[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("]", "")
                            mvarStringCollection.Add(strUniqueNamePartArray(K))
                        End If
                    Next
                Else
                    mvarStringCollection.Add(strUniqueNameArray(J))
                End If
            End If
        Next

        ' At least two parts are required; a one-part name leaves the parent caption empty.
        If mvarStringCollection.Count > 1 Then
            mvarParentCaption = mvarStringCollection.Item(mvarStringCollection.Count - 2)
        Else
            mvarParentCaption = ""
        End If

    End Sub
    ''' <summary>
    ''' Performs the same computation as ExtractParentMemberUniqueName but always recomputes. It
    ''' overwrites the cached mvarParentUniqueName, including any value assigned through the
    ''' ParentUniqueName setter, and returns it.
    ''' </summary>
    Public Function GetParentMemberUniqueName() As String
        Dim strUniqueNameArray() As String
        Dim strUniqueNamePartArray() As String
        Dim mvarStringCollection As StringCollection
        Dim mvarLastUniqueName As String
        Dim strUniqueName As String
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer
        Dim M As Integer

        'Instantiate local variables
        mvarStringCollection = New StringCollection
        strUniqueName = Me.UniqueName

        If Right(strUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            J = InStr(strUniqueName, ".DATAMEMBER")
            strUniqueName = Left(strUniqueName, J - 2)
        End If

        strUniqueNameArray = strUniqueName.Split("]"c)
        M = strUniqueNameArray.GetLowerBound(0)
        K = strUniqueNameArray.GetUpperBound(0)
        For J = M To K
            If strUniqueNameArray(J) <> "" Then
                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace(".[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("]", "")

                strUniqueNamePartArray = strUniqueNameArray(J).Split("]"c)
                If strUniqueNamePartArray.Length > 0 Then
                    L = strUniqueNamePartArray.GetLowerBound(0)
                    M = strUniqueNamePartArray.GetUpperBound(0)
                    For K = L To M
                        If strUniqueNamePartArray(K) <> "" Then
                            strUniqueNamePartArray(K) = _
                            strUniqueNamePartArray(K).Replace(".[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("]", "")
                            mvarStringCollection.Add(strUniqueNamePartArray(K))
                        End If
                    Next
                Else
                    mvarStringCollection.Add(strUniqueNameArray(J))
                End If
            End If
        Next

        If mvarStringCollection.Count > 0 Then
            mvarLastUniqueName = ""
            For J = 0 To mvarStringCollection.Count - 2
                If J < mvarStringCollection.Count - 2 Then
                    mvarLastUniqueName = mvarLastUniqueName & mvarStringCollection.Item(J) & "].["
                Else
                    mvarLastUniqueName = mvarLastUniqueName & mvarStringCollection.Item(J)
                End If
            Next

            mvarLastUniqueName = "[" & mvarLastUniqueName & "]"
            mvarParentUniqueName = mvarLastUniqueName
        Else
            mvarParentUniqueName = ""
        End If

        GetParentMemberUniqueName = mvarParentUniqueName
    End Function

    ''' <summary>
    ''' Performs the same computation as ExtractParentMemberCaption. It always recomputes, replaces
    ''' the cached parent caption, and returns it.
    ''' </summary>
    Public Function GetParentMemberCaption() As String
        Dim strUniqueNameArray() As String
        Dim strUniqueNamePartArray() As String
        Dim mvarStringCollection As StringCollection
        Dim strUniqueName As String
        Dim J As Integer
        Dim K As Integer
        Dim L As Integer
        Dim M As Integer

        'Instantiate local variables
        mvarStringCollection = New StringCollection
        strUniqueName = Me.UniqueName

        If Right(strUniqueName, Len(".DATAMEMBER")) = ".DATAMEMBER" Then
            J = InStr(strUniqueName, ".DATAMEMBER")
            strUniqueName = Left(strUniqueName, J - 2)
        End If

        strUniqueNameArray = strUniqueName.Split("]"c)
        M = strUniqueNameArray.GetLowerBound(0)
        K = strUniqueNameArray.GetUpperBound(0)
        For J = M To K
            If strUniqueNameArray(J) <> "" Then
                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace(".[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("[", "")

                strUniqueNameArray(J) = _
                    strUniqueNameArray(J).Replace("]", "")

                strUniqueNamePartArray = strUniqueNameArray(J).Split("]"c)
                If strUniqueNamePartArray.Length > 0 Then
                    L = strUniqueNamePartArray.GetLowerBound(0)
                    M = strUniqueNamePartArray.GetUpperBound(0)
                    For K = L To M
                        If strUniqueNamePartArray(K) <> "" Then
                            strUniqueNamePartArray(K) = _
                            strUniqueNamePartArray(K).Replace(".[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("[", "")

                            strUniqueNamePartArray(K) = _
                                strUniqueNamePartArray(K).Replace("]", "")
                            mvarStringCollection.Add(strUniqueNamePartArray(K))
                        End If
                    Next
                Else
                    mvarStringCollection.Add(strUniqueNameArray(J))
                End If
            End If
        Next

        If mvarStringCollection.Count > 1 Then
            mvarParentCaption = mvarStringCollection.Item(mvarStringCollection.Count - 2)
        Else
            mvarParentCaption = ""
        End If

        GetParentMemberCaption = mvarParentCaption
    End Function


    ''' <summary>
    ''' Builds a full name from the hierarchy unique name and this member's own caption, without any
    ''' server call. At depth 0, hierarchy "[Date].[Calendar]" with caption "All" gives
    ''' "[Date].[Calendar].[All]".
    ''' </summary>
    Public Sub ExtractStaticFullName()
        Dim J As Integer

        mvarFullName = Me.HierarchyUniqueName

        If Me.LevelDepth > 0 Then
            For J = 0 To Me.LevelDepth
                ' The dot is written only when something precedes it, so an empty hierarchy unique
                ' name does not leave a leading ".".
                If mvarFullName <> "" Then
                    mvarFullName = mvarFullName & "."
                End If
                mvarFullName = mvarFullName & "[" & Me.Caption & "]"
            Next
        Else
            mvarFullName = mvarFullName & ".[" & Me.Caption & "]"
        End If
    End Sub

    ''' <summary>
    ''' Sets FullName to a path of ancestor captions under the hierarchy unique name. UniqueName is
    ''' used as the fallback whenever there is no query result, no selected cube, a depth of 0, an
    ''' empty query result or any exception.
    ''' </summary>
    Public Sub ExtractFullName()
        Dim J As Integer
        Dim mvarCellSet As Microsoft.AnalysisServices.AdomdClient.CellSet
        Dim mvarVirtualOlapServerError As VirtualErrorInfoBase
        Dim strMDX As String

        Dim mvarMember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim mvarStringCollection As StringCollection
        Dim mvarPosition As Microsoft.AnalysisServices.AdomdClient.Position
        Dim mvarLevel As Server.Level

        mvarFullName = Me.UniqueName

        If Me.QueryResult Is Nothing Then
            Exit Sub
        Else
            If Me.QueryResult.SelectedCube Is Nothing Then
                Exit Sub
            Else
                Try
                    ' For levels below the top with a known unique name, the cube's matching level
                    ' builds the name from the unique name, parent unique name and caption, and
                    ' the method returns. Reading ParentUniqueName here may trigger its lazy
                    ' extraction. If the cube has no level with that unique name, control falls
                    ' through to the MDX query.
                    If Not (Me.LevelName = "" OrElse Me.LevelDepth <= 0) Then
                        mvarLevel = Me.QueryResult.SelectedCube.LevelFromUniqueName(Me.Level.UniqueName)
                        If Not (mvarLevel Is Nothing) Then
                            mvarFullName = mvarLevel.ExtractFullName(Me.UniqueName, Me.ParentUniqueName, Me.Caption)
                            Exit Sub
                        End If
                    End If

                    mvarCellSet = Nothing
                    mvarStringCollection = Nothing

                    ' Depth 0 sends no query, so the cell set stays Nothing and FullName remains
                    ' UniqueName.
                    If Me.LevelDepth > 0 Then
                        strMDX = "SELECT" & vbCrLf
                        strMDX = strMDX & "{" & vbCrLf

                        ' Ancestors are listed from the farthest to the member itself, top-down.
                        ' Depth 2 produces Ancestor(U,2), Ancestor(U,1), Ancestor(U,0) on axis 0
                        ' of the bracketed selected cube. Distance 0 is the member.
                        For J = Me.LevelDepth To 0 Step -1
                            strMDX = strMDX & "Ancestor("
                            strMDX = strMDX & Me.UniqueName & ","
                            strMDX = strMDX & J.ToString()
                            strMDX = strMDX & ")"

                            If J > 0 Then
                                strMDX = strMDX & "," & vbCrLf
                            Else
                                strMDX = strMDX & vbCrLf
                            End If
                        Next

                        strMDX = strMDX & "}" & vbCrLf
                        strMDX = strMDX & "ON AXIS(0)" & vbCrLf
                        strMDX = strMDX & "FROM" & vbCrLf
                        strMDX = strMDX & "[" & Me.QueryResult.SelectedCube.Name & "]"

                        mvarVirtualOlapServerError = Nothing
                        ' The error object is reset before each call. Its contents are not checked
                        ' afterwards; a Nothing cell set simply leaves the unique name in place.
                        mvarCellSet = Me.QueryResult.SelectedCube.ExecuteCellSet(strMDX, mvarVirtualOlapServerError)
                    End If

                    If Not (mvarCellSet Is Nothing) Then
                        If mvarCellSet.Axes(0).Positions.Count > 0 Then
                            mvarStringCollection = New StringCollection
                            ' Captions are collected in axis order for every member of every
                            ' position, so the list runs from the top ancestor down to this
                            ' member.
                            For Each mvarPosition In mvarCellSet.Axes(0).Positions
                                For Each mvarMember In mvarPosition.Members
                                    mvarStringCollection.Add(mvarMember.Caption)
                                Next

                            Next
                        End If
                    End If

                    If Not (mvarStringCollection Is Nothing) Then
                        If mvarStringCollection.Count > 0 Then
                            ' The result is the hierarchy unique name, a dot, then each caption in
                            ' brackets joined by dots. Captions "2004", "H1" and "Q1" under
                            ' "[Date].[Calendar]" give "[Date].[Calendar].[2004].[H1].[Q1]".
                            mvarFullName = Me.HierarchyUniqueName & "."
                            For J = 0 To mvarStringCollection.Count - 1
                                mvarFullName = mvarFullName & "[" & mvarStringCollection.Item(J) & "]"
                                If J < mvarStringCollection.Count - 1 Then
                                    mvarFullName = mvarFullName & "."
                                End If
                            Next
                        End If
                    End If
                Catch ex As Exception
                    ' Any failure in the level lookup, the query or the reading of the cell set
                    ' falls back to the plain unique name, so callers always end up with some
                    ' non-empty path if UniqueName is set.
                    mvarFullName = UniqueName
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Copies into QueryMemberProperties only those properties whose unique name appears among the
    ''' level's declared LevelProperties. A level with no declared properties copies nothing, and a
    ''' Nothing member or empty property set returns immediately. Call this before the first
    ''' ShortTooltip read, because the tooltip is cached.
    ''' </summary>
    Public Sub AddMemberProperty(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member)
        Dim mvarMemberProperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Dim mvarQueryMemberProperty As QueryMemberProperty

        If MyMember Is Nothing Then
            Exit Sub
        End If
        If MyMember.MemberProperties Is Nothing Then
            Exit Sub
        ElseIf MyMember.MemberProperties.Count <= 0 Then
            Exit Sub
        Else
            For Each mvarMemberProperty In MyMember.MemberProperties
                ' Me.Level is dereferenced here, so this needs a non-null level whenever the
                ' member has properties.
                If Me.Level.LevelProperties.Count > 0 Then
                    If Not (Me.Level.LevelProperties.ItemByUniqueName(mvarMemberProperty.UniqueName) Is Nothing) Then
                        mvarQueryMemberProperty = New QueryMemberProperty(Me.Level)
                        mvarQueryMemberProperty.Name = mvarMemberProperty.Name
                        mvarQueryMemberProperty.UniqueName = mvarMemberProperty.UniqueName
                        ' A property with a Nothing value is still added, but its Value stays at
                        ' whatever QueryMemberProperty sets by default.
                        If Not (mvarMemberProperty.Value Is Nothing) Then
                            mvarQueryMemberProperty.Value = mvarMemberProperty.Value.ToString
                        End If
                        Me.QueryMemberProperties.Add(mvarQueryMemberProperty)
                    End If
                End If
            Next
        End If
    End Sub
#End Region

#Region "IDisposable Support"
    Private disposedValue As Boolean = False        ' To detect redundant calls
    ''' <summary>
    ''' When called with disposing True, clears the cached strings and empties the member property
    ''' list. The level, query result, source and tag references are left as they are. The disposed
    ''' flag is set on every call, including when disposing is False.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                If Not (mvarName Is Nothing) Then
                    mvarName = Nothing
                End If
                If Not (mvarUniqueName Is Nothing) Then
                    mvarUniqueName = Nothing
                End If
                If Not (mvarCaption Is Nothing) Then
                    mvarCaption = Nothing
                End If
                If Not (mvarParentUniqueName Is Nothing) Then
                    mvarParentUniqueName = Nothing
                End If

                If Not (mvarParentCaption Is Nothing) Then
                    mvarParentCaption = Nothing
                End If

                If Not (mvarFullName Is Nothing) Then
                    mvarFullName = Nothing
                End If

                If Not (mvarShortTooltip Is Nothing) Then
                    mvarShortTooltip = Nothing
                End If

                If Not (mvarLongTooltip Is Nothing) Then
                    mvarLongTooltip = Nothing
                End If

                If Not (mvarQueryMemberProperties Is Nothing) Then
                    mvarQueryMemberProperties.Clear()
                End If
            End If
        End If
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put clean-up code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Tells the garbage collector that no finalizer needs to run for this object, since
        ' clean-up has already been done.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
