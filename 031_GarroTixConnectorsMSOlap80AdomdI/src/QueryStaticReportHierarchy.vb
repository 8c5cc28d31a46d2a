''' <summary>
''' Describes one hierarchy by its name and unique name and those of its dimension, and owns a
''' levels collection, a members collection and a member-property name list, all created empty in
''' the constructor. Clone copies only the four names and IsMeasureHeirarchy, so the copy starts
''' with empty levels, members and property names and a MemberPropertiesCount of 0. ArrangeLevels
''' does nothing for fewer than two levels. Otherwise it exchange-sorts the depths ascending, builds
''' a new collection from the first level found at each depth and swaps it in, so anyone holding the
''' old collection keeps the old order. Levels that share a depth collapse: levels A, B and C at
''' depths 2, 0 and 2 become B then A, and C is dropped.
''' </summary>
Public Class QueryStaticReportHierarchy
    Private mvarHierarchyName As String ' local copy
    Private mvarHierarchyUniqueName As String ' local copy
    Private mvarDimensionName As String ' local copy
    Private mvarDimensionUniqueName As String ' local copy
    Private mvarIsMeasureHeirarchy As Boolean ' local copy

    Private mvarQueryStaticReportLevels As QueryStaticReportLevels 'local copy
    Private mvarQueryStaticReportMembers As QueryStaticReportMembers 'local copy

    Private mvarMemberPropertiesCount As Integer = 0 ' local copy
    Private mvarMemberPropertiesNames As GarroTix.Strings.CPStrings ' local copy

    Public Sub New(ByVal MyHierarchyName As String, ByVal MyHierarchyUniqueName As String, ByVal MyDimensionName As String, ByVal MyDimensionUniqueName As String)
        Me.mvarHierarchyName = MyHierarchyName
        Me.mvarHierarchyUniqueName = MyHierarchyUniqueName
        Me.mvarDimensionName = MyDimensionName
        Me.mvarDimensionUniqueName = MyDimensionUniqueName

        Me.mvarMemberPropertiesNames = New GarroTix.Strings.CPStrings

        Me.mvarQueryStaticReportLevels = New QueryStaticReportLevels
        Me.mvarQueryStaticReportMembers = New QueryStaticReportMembers
    End Sub

    Public Function Clone() As QueryStaticReportHierarchy
        Dim TargetQueryStaticReportHierarchy As QueryStaticReportHierarchy
        TargetQueryStaticReportHierarchy = New QueryStaticReportHierarchy(Me.mvarHierarchyName, Me.mvarHierarchyUniqueName, Me.mvarDimensionName, Me.mvarDimensionUniqueName)
        TargetQueryStaticReportHierarchy.IsMeasureHeirarchy = Me.mvarIsMeasureHeirarchy

        Return TargetQueryStaticReportHierarchy
    End Function

    Public ReadOnly Property HierarchyName() As String
        Get
            HierarchyName = mvarHierarchyName
        End Get
    End Property

    Public ReadOnly Property HierarchyUniqueName() As String
        Get
            HierarchyUniqueName = mvarHierarchyUniqueName
        End Get
    End Property

    Public ReadOnly Property DimensionName() As String
        Get
            DimensionName = mvarDimensionName
        End Get
    End Property

    Public ReadOnly Property DimensionUniqueName() As String
        Get
            DimensionUniqueName = mvarDimensionUniqueName
        End Get
    End Property

    Public Property IsMeasureHeirarchy() As Boolean
        Get
            IsMeasureHeirarchy = mvarIsMeasureHeirarchy
        End Get
        Set(ByVal value As Boolean)
            mvarIsMeasureHeirarchy = value
        End Set
    End Property

    Public ReadOnly Property QueryStaticReportLevels() As QueryStaticReportLevels
        Get
            Return Me.mvarQueryStaticReportLevels
        End Get
    End Property

    Public ReadOnly Property QueryStaticReportMembers() As QueryStaticReportMembers
        Get
            Return Me.mvarQueryStaticReportMembers
        End Get
    End Property

    Public Property MemberPropertiesCount() As Integer
        Get
            MemberPropertiesCount = mvarMemberPropertiesCount
        End Get
        Set(ByVal value As Integer)
            mvarMemberPropertiesCount = value
        End Set
    End Property

    Public Property MemberPropertiesNames() As GarroTix.Strings.CPStrings
        Get
            MemberPropertiesNames = mvarMemberPropertiesNames
        End Get
        Set(ByVal value As GarroTix.Strings.CPStrings)
            mvarMemberPropertiesNames = value
        End Set
    End Property

    Friend Sub ArrangeLevels()
        If (Me.mvarQueryStaticReportLevels Is Nothing) Then Return
        If (Me.mvarQueryStaticReportLevels.Count <= 1) Then Return
        Dim Depths() As Integer = New Integer(Me.mvarQueryStaticReportLevels.Count - 1) {}
        For i As Integer = 0 To Me.mvarQueryStaticReportLevels.Count - 1
            Depths(i) = Me.mvarQueryStaticReportLevels.Item(i).LevelDepth
        Next
        For I As Integer = Depths.GetLowerBound(0) To Depths.GetUpperBound(0) - 1
            For J As Integer = (I + 1) To Depths.GetUpperBound(0)
                If (Depths(I) > Depths(J)) Then
                    Dim Aux As Integer = Depths(I)
                    Depths(I) = Depths(J)
                    Depths(J) = Aux
                End If
            Next
        Next
        Dim TargetQueryStaticReportLevels As New QueryStaticReportLevels
        Dim SourceQueryStaticReportsLevel As QueryStaticReportLevel
        For I As Integer = Depths.GetLowerBound(0) To Depths.GetUpperBound(0)
            SourceQueryStaticReportsLevel = mvarQueryStaticReportLevels.GetLevelByDepth(Depths(I))
            If (Not (SourceQueryStaticReportsLevel Is Nothing)) Then
                TargetQueryStaticReportLevels.Add(SourceQueryStaticReportsLevel)
            End If
        Next
        If (Not (TargetQueryStaticReportLevels Is Nothing)) Then
            Me.mvarQueryStaticReportLevels = TargetQueryStaticReportLevels
        End If
    End Sub
End Class
