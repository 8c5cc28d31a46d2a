' One member of a level: its unique name, caption and full name, the table axis it lies on, its
' grid position, visibility and member properties, with hierarchy, level and dimension details
' read through the owning level. The constructor puts a member on the column axis with Row, Column
' and CurrentRow at -1 and Visible False until callers set them. Clone shares the same level and
' copies names, axis, position and visibility, but the copy gets a fresh empty property list and a
' MemberPropertiesCount of 0. ShortToolTip builds hover text from the caption and, when a level is
' set, from the hierarchy and dimension names.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Public Class QueryStaticReportMember
    ''' <summary>
    ''' Owning level. Every hierarchy, dimension and level property below goes through it, so when
    ''' this is Nothing those properties throw a NullReferenceException. Clone passes the same
    ''' reference on.
    ''' </summary>
    Private mvarQueryStaticReportLevel As QueryStaticReportLevel 'local copy

    Private mvarMemberUniqueName As String 'local copy
    Private mvarMemberCaption As String 'local copy
    Private mvarMemberFullName As String 'local copy

    Private mvarRow As Integer   'local copy
    Private mvarColumn As Integer  'local copy
    Private mvarCurrentRow As Integer    'local copy
    Private mvarVisible As Boolean 'local copy

    Private mvarTableAxisIndex As TableAxisIndexEnum ' local copy

    Private mvarMemberPropertiesCount As Integer = 0 ' local copy
    Private mvarMemberProperties As GarroTix.Strings.CPStrings ' local copy

    Public Sub New(ByRef MyQueryStaticReportLevel As QueryStaticReportLevel, ByVal MyMemberUniqueName As String, ByVal MyMemberCaption As String, ByVal MyMemberFullName As String)
        Me.mvarQueryStaticReportLevel = MyQueryStaticReportLevel

        Me.mvarMemberUniqueName = MyMemberUniqueName
        Me.mvarMemberCaption = MyMemberCaption
        Me.mvarMemberFullName = MyMemberFullName

        ' Columns is the default axis, so a member whose axis is never set lands in the Cols part
        ' of a cell tooltip.
        Me.mvarTableAxisIndex = TableAxisIndexEnum.heMyTableAxisCols

        Me.mvarMemberProperties = New GarroTix.Strings.CPStrings

        ' -1 marks a position that has not been assigned yet. Clone copies these values unchanged.
        Me.mvarRow = -1
        Me.mvarColumn = -1
        Me.mvarCurrentRow = -1
    End Sub

    Public Function Clone() As QueryStaticReportMember
        Dim TargetQueryStaticReportMember As QueryStaticReportMember
        TargetQueryStaticReportMember = New QueryStaticReportMember(Me.mvarQueryStaticReportLevel, Me.mvarMemberUniqueName, Me.mvarMemberCaption, Me.mvarMemberFullName)
        TargetQueryStaticReportMember.mvarTableAxisIndex = Me.mvarTableAxisIndex
        TargetQueryStaticReportMember.mvarRow = Me.mvarRow
        TargetQueryStaticReportMember.mvarColumn = Me.mvarColumn
        TargetQueryStaticReportMember.mvarCurrentRow = Me.mvarCurrentRow

        TargetQueryStaticReportMember.Visible = mvarVisible


        Return TargetQueryStaticReportMember
    End Function

    Public Property Visible() As Boolean
        Get
            Visible = mvarVisible
        End Get
        Set(ByVal value As Boolean)
            mvarVisible = value
        End Set
    End Property

    Public Property MemberPropertiesCount() As Integer
        Get
            MemberPropertiesCount = mvarMemberPropertiesCount
        End Get
        Set(ByVal value As Integer)
            mvarMemberPropertiesCount = value
        End Set
    End Property

    Public Property MemberProperties() As GarroTix.Strings.CPStrings
        Get
            MemberProperties = mvarMemberProperties
        End Get
        Set(ByVal value As GarroTix.Strings.CPStrings)
            mvarMemberProperties = value
        End Set
    End Property

    ''' <summary>
    ''' Reached in two hops, level and then its hierarchy, and both must be set for this and the
    ''' name properties below.
    ''' </summary>
    Public ReadOnly Property QueryStaticReportHierarchy() As QueryStaticReportHierarchy
        Get
            Return Me.QueryStaticReportLevel.QueryStaticReportHierarchy
        End Get
    End Property

    Public ReadOnly Property QueryStaticReportLevel() As QueryStaticReportLevel
        Get
            Return Me.mvarQueryStaticReportLevel
        End Get
    End Property

    Public ReadOnly Property HierarchyName() As String
        Get
            HierarchyName = Me.QueryStaticReportHierarchy.HierarchyName
        End Get
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            HierarchyUniqueName = Me.QueryStaticReportHierarchy.HierarchyUniqueName
        End Get
    End Property
    Public ReadOnly Property DimensionName() As String
        Get
            DimensionName = Me.QueryStaticReportHierarchy.DimensionName
        End Get
    End Property
    Public ReadOnly Property DimensionUniqueName() As String
        Get
            DimensionUniqueName = Me.QueryStaticReportHierarchy.DimensionUniqueName
        End Get
    End Property

    Public ReadOnly Property LevelUniqueName() As String
        Get
            Return Me.QueryStaticReportLevel.LevelUniqueName
        End Get
    End Property

    Public ReadOnly Property LevelCaption() As String
        Get
            Return Me.QueryStaticReportLevel.LevelCaption
        End Get
    End Property

    Public ReadOnly Property LevelDepth() As Integer
        Get
            Return Me.QueryStaticReportLevel.LevelDepth
        End Get
    End Property

    Public ReadOnly Property MemberUniqueName() As String
        Get
            MemberUniqueName = mvarMemberUniqueName
        End Get
    End Property
    Public ReadOnly Property MemberCaption() As String
        Get
            MemberCaption = mvarMemberCaption
        End Get
    End Property
    Public ReadOnly Property MemberFullName() As String
        Get
            MemberFullName = mvarMemberFullName
        End Get
    End Property

    Public Property TableAxisIndex() As TableAxisIndexEnum
        Get
            TableAxisIndex = mvarTableAxisIndex
        End Get
        Set(ByVal value As TableAxisIndexEnum)
            mvarTableAxisIndex = value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Row = mvarRow
        End Get
        Set(ByVal value As Integer)
            mvarRow = value
        End Set
    End Property

    Public Property Column() As Integer
        Get
            Column = mvarColumn
        End Get
        Set(ByVal value As Integer)
            mvarColumn = value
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

    ''' <summary>
    ''' Rebuilt on each read. Example: caption Q1 with dimension unique name [Time] and hierarchy
    ''' unique name [Time].[Fiscal] gives three lines, Caption, Hierarchy and Dimension. When the
    ''' two unique names match, the Hierarchy line is left out. The last line has no trailing line
    ''' break.
    ''' </summary>
    Public ReadOnly Property ShortToolTip() As String
        Get
            Dim MyShortToolTip As String = ""
            MyShortToolTip = MyShortToolTip & "Caption           : " & Me.MemberCaption & vbCrLf
            ' Without a level only the caption line is returned. This guard does not cover a level
            ' whose hierarchy is Nothing, which still throws in the names below.
            If (Not (Me.QueryStaticReportLevel Is Nothing)) Then
                If (Not (Me.DimensionUniqueName = Me.HierarchyUniqueName)) Then
                    MyShortToolTip = MyShortToolTip & "Hierarchy        : " & Me.HierarchyName & vbCrLf
                    MyShortToolTip = MyShortToolTip & "Dimension       : " & Me.DimensionName
                Else
                    MyShortToolTip = MyShortToolTip & "Dimension       : " & Me.DimensionName
                End If
            End If

            ShortToolTip = MyShortToolTip
        End Get
    End Property

End Class
