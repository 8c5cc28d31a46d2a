''' <summary>
''' Ordered collection of KPIGroup objects. It serves either as a cube's top-level list or as the
''' subgroup list of one group, depending on which constructor built it. Add chooses an insert
''' position from group depth and display folder, and items can be looked up by position or by Name.
''' Cube, database, server and client are all reached through the stored cube.
''' </summary>
Public Class KPIGroups
    Inherits BaseCollectionObject

    Private mvarCube As Cube
    Private mvarKpiGroup As KPIGroup

    ''' <summary>
    ''' Top-level collection: no parent group, so IsSubgroup is false.
    ''' </summary>
    Public Sub New(ByRef MyCube As Cube)
        mvarCube = MyCube
        mvarKpiGroup = Nothing
    End Sub

    ''' <summary>
    ''' Subgroup collection: the cube is taken from the group, which must already have its own
    ''' KPIGroups collection set.
    ''' </summary>
    Public Sub New(ByRef KpiGroup As KPIGroup)
        mvarCube = KpiGroup.Cube
        mvarKpiGroup = KpiGroup
    End Sub

    ''' <summary>
    ''' Only the first item's depth is compared. A deeper new group goes to index 1. A shallower one
    ''' goes to index 0. At equal depth, the position advances past items whose DisplayFolder sorts
    ''' before the new one. Example: adding depth-1 "B" to [A (1), C (1)] stops at C and inserts at
    ''' 1. Reaching the end appends. Returns the index used.
    ''' </summary>
    Friend Overloads Function Add(ByVal Value As KPIGroup) As Integer
        Dim MyInsertIndex As Integer

        MyInsertIndex = 0
        If Count > 0 Then
            If Me.Item(MyInsertIndex).GroupLevelDepth < Value.GroupLevelDepth Then
                MyInsertIndex = MyInsertIndex + 1
            ElseIf Me.Item(MyInsertIndex).GroupLevelDepth = Value.GroupLevelDepth Then
                Do While Me.Item(MyInsertIndex).DisplayFolder < Value.DisplayFolder
                    MyInsertIndex = MyInsertIndex + 1
                    If MyInsertIndex >= Me.Count Then
                        Exit Do
                    End If
                Loop
            End If
        End If

        Me.Insert(MyInsertIndex, Value)
        Return MyInsertIndex
    End Function

    ' -----
    Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As KPIGroup)
        List.Insert(MyIndex, MyCategory)
    End Sub

    ' -----
    Default Public Overloads Property Item(ByVal Index As Integer) As KPIGroup
        Get
            Return CType(List.Item(Index), KPIGroup)
        End Get
        Set(ByVal value As KPIGroup)
            List.Item(Index) = value
        End Set
    End Property


    ''' <summary>
    ''' Linear search by Name that returns the first match, or Nothing when no group has that name.
    ''' </summary>
    Default Public Overloads ReadOnly Property Item(ByVal MyNetworkName As String) As KPIGroup
        Get
            For Each MyKpiGroup As KPIGroup In List
                If MyKpiGroup.Name = MyNetworkName Then
                    Return MyKpiGroup
                End If
            Next

            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal Category As KPIGroup)
        List.Remove(Category)
    End Sub


    ' -----
    Public Overloads Function Contains(ByVal Category As KPIGroup) As Boolean
        Return List.Contains(Category)
    End Function

    Public Overloads Function Exists(ByVal MyName As String) As Boolean
        For Each MyKpiSubGroup As KPIGroup In Me
            If MyKpiSubGroup.Name = MyName Then
                Return True
            End If
        Next

        Return False
    End Function


    ''' <summary>
    ''' Compares names with String.Equals, which is ordinal and case-sensitive, and returns False at
    ''' once on an empty collection.
    ''' </summary>
    Private Function CheckingExistingItem(ByVal Key As String) As Boolean
        Dim i As Integer
        Dim MyCategory As KPIGroup

        If Count <= 0 Then
            Return False
        End If

        For i = 0 To Count - 1
            MyCategory = Me.Item(i)
            If MyCategory.Name.Equals(Key) Then
                Return True
            End If
        Next
        Return False
    End Function

    ' *************************************************************************************


    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.KPIGroups
        End Get
    End Property

    Public Overrides ReadOnly Property ModuleName As String
        Get
            Return Me.GetType.Name
        End Get
    End Property


    '***** IsSubgroup
    Public ReadOnly Property IsSubgroup As Boolean
        Get
            Return mvarKpiGroup IsNot Nothing
        End Get
    End Property

    '***** ParentGroup
    Public ReadOnly Property ParentGroup() As KPIGroup
        Get
            Return mvarKpiGroup
        End Get
    End Property


    '***** Cube
    Public ReadOnly Property Cube As Cube
        Get
            Return mvarCube
        End Get
    End Property

    '***** Database
    Public ReadOnly Property Database As Database
        Get
            Return mvarCube.Database
        End Get
    End Property

    '***** Server
    Public ReadOnly Property Server As Server
        Get
            Return mvarCube.Server
        End Get
    End Property

    '***** Client
    Public ReadOnly Property Client As Client
        Get
            Return mvarCube.Client
        End Get
    End Property

End Class
