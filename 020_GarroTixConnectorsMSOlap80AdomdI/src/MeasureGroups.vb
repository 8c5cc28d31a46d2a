' Fills measure-group lists once, in the constructors, from ADOMD.NET schema rowsets on the
' database's active connection. When there is no connection, the list is left empty and nothing is
' thrown. The cube constructor creates one MeasureGroup per rowset row. The dimension constructor
' creates no groups of its own: it looks each row's group name up in the cube's MeasureGroups and
' reuses that instance, so it depends on the cube's list being built. Name lookups ignore case,
' and a miss returns Nothing.
Imports Microsoft.AnalysisServices.AdomdClient

''' <summary>
''' The measure groups of a cube, read from the server's MDSCHEMA_MEASUREGROUPS rowset; for a
''' dimension, those of its cube that the dimension is related to (MDSCHEMA_MEASUREGROUP_DIMENSIONS).
''' </summary>
Public Class MeasureGroups
    Inherits BaseCollectionObject

    Public Sub New(ByRef MyCube As Cube)
        Dim oConnection As AdomdConnection = MyCube.Database.ActiveConnection
        If oConnection Is Nothing Then Return
        ' Schema restrictions go by position: catalog, schema (Nothing leaves it open), then cube
        ' name.
        Dim oTable As DataTable = oConnection.GetSchemaDataSet(AdomdSchemaGuid.MeasureGroups, New Object() {MyCube.Database.Name, Nothing, MyCube.Name}).Tables(0)
        For Each oRow As DataRow In oTable.Rows
            List.Add(New MeasureGroup(MyCube, oRow))
        Next
    End Sub

    Public Sub New(ByRef MyDimension As Dimension)
        Dim oConnection As AdomdConnection = MyDimension.Cube.Database.ActiveConnection
        If oConnection Is Nothing Then Return
        ' Here the fourth restriction, measure group, is left open and the fifth limits the rows
        ' to this dimension's unique name, so each row names one group the dimension is related
        ' to.
        Dim oTable As DataTable = oConnection.GetSchemaDataSet(AdomdSchemaGuid.MeasureGroupDimensions, New Object() {MyDimension.Cube.Database.Name, Nothing, MyDimension.Cube.Name, Nothing, MyDimension.UniqueName}).Tables(0)
        For Each oRow As DataRow In oTable.Rows
            ' A group name that the cube's own list does not hold gives Nothing, and that row is
            ' skipped.
            Dim oGroup As MeasureGroup = MyDimension.Cube.MeasureGroups(CStr(oRow("MEASUREGROUP_NAME")))
            ' The Contains check compares object instances, so a group that comes back in several
            ' rows is added only once.
            If oGroup IsNot Nothing AndAlso Not List.Contains(oGroup) Then List.Add(oGroup)
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As MeasureGroup
        Get
            Return CType(List(Index), MeasureGroup)
        End Get
    End Property

    ''' <summary>
    ''' The list is scanned in order, so if two names differ only by case, the first one added wins.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyName As String) As MeasureGroup
        Get
            For Each oGroup As MeasureGroup In List
                If String.Equals(oGroup.Name, MyName, StringComparison.OrdinalIgnoreCase) Then Return oGroup
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' True exactly when the case-insensitive name lookup finds a group.
    ''' </summary>
    Public Function Contains(ByVal MyName As String) As Boolean
        Return Item(MyName) IsNot Nothing
    End Function
End Class

''' <summary>
''' The dimensions a measure group is related to, from MDSCHEMA_MEASUREGROUP_DIMENSIONS.
''' </summary>
Public Class MeasureGroupDimensions
    Inherits BaseCollectionObject

    Public Sub New(ByVal MyMeasureGroup As MeasureGroup)
        Dim oConnection As AdomdConnection = MyMeasureGroup.Cube.Database.ActiveConnection
        If oConnection Is Nothing Then Return
        ' The fourth restriction limits rows to this group's name, and each row becomes a new
        ' MeasureGroupDimension without any duplicate check.
        Dim oTable As DataTable = oConnection.GetSchemaDataSet(AdomdSchemaGuid.MeasureGroupDimensions, New Object() {MyMeasureGroup.Cube.Database.Name, Nothing, MyMeasureGroup.Cube.Name, MyMeasureGroup.Name}).Tables(0)
        For Each oRow As DataRow In oTable.Rows
            List.Add(New MeasureGroupDimension(MyMeasureGroup, oRow))
        Next
    End Sub

    Default Public ReadOnly Property Item(ByVal Index As Integer) As MeasureGroupDimension
        Get
            Return CType(List(Index), MeasureGroupDimension)
        End Get
    End Property

    ''' <summary>The group's dimension with this name (case ignored), or Nothing.</summary>
    Public Function FindByDimensionName(ByVal MyName As String) As MeasureGroupDimension
        ' The match is on the dimension's Name, not its unique name, and the first match in list
        ' order is returned.
        For Each oDimension As MeasureGroupDimension In List
            If String.Equals(oDimension.Name, MyName, StringComparison.OrdinalIgnoreCase) Then Return oDimension
        Next
        Return Nothing
    End Function
End Class

''' <summary>
''' The display folders of a measure group, in the order they were added.
''' </summary>
Public Class MeasureDisplayFolders
    Inherits BaseCollectionObject

    Private mvarMeasureGroup As CPMeasureGroup

    Public Sub New(ByRef MyMeasureGroup As CPMeasureGroup)
        mvarMeasureGroup = MyMeasureGroup
    End Sub

    Public Function Add(ByVal MyFolder As MeasureDisplayFolder) As Integer
        Return List.Add(MyFolder)
    End Function

    Default Public ReadOnly Property Item(ByVal Index As Integer) As MeasureDisplayFolder
        Get
            Return CType(List(Index), MeasureDisplayFolder)
        End Get
    End Property

    ''' <summary>
    ''' Case is ignored, and the first folder added under a name hides any later one with the same
    ''' name.
    ''' </summary>
    Default Public ReadOnly Property Item(ByVal MyName As String) As MeasureDisplayFolder
        Get
            For Each oFolder As MeasureDisplayFolder In List
                If String.Equals(oFolder.Name, MyName, StringComparison.OrdinalIgnoreCase) Then Return oFolder
            Next
            Return Nothing
        End Get
    End Property
End Class
