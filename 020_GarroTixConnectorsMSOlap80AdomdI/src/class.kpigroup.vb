''' <summary>
''' Represents one display-folder group of KPIs inside a cube. It holds the group's name, display
''' name, folder path and depth, a collection of subgroups and a collection of KPIs. Cube, database,
''' server and client are all reached through the KPIGroups collection it was created in, which is
''' why that collection is stored first in the constructor. ParentPath is derived from the folder
''' text, and the short tooltip is built once and then reused.
''' </summary>
Public Class KPIGroup
    Inherits BaseObject

    Private mvarKpiSubGroups As KPIGroups
    Private mvarKpiGroups As KPIGroups
    Private mvarKpis As KPIs

    Private mvarDisplayName As String
    Private mvarDisplayFolder As String

    Private mvarPathIndex As Integer
    Private mvarPathElement As String
    Private mvarGroupLevelDepth As Integer

    ' *************************************************************************************
    '       METHODS/FUNCTIONS
    ' *************************************************************************************
    Public Sub New(ByRef MyKPIGroups As KPIGroups, ByVal MyName As String, ByVal MyDisplayName As String, ByVal MyDisplayFolder As String, ByVal MyLevelDepth As Integer)
        ' Has to come first: the Cube property reads mvarKpiGroups, and both the subgroup
        ' collection and the KPI collection created below ask for the cube.
        mvarKpiGroups = MyKPIGroups
        mvarName = MyName
        mvarDisplayName = MyDisplayName
        mvarDisplayFolder = MyDisplayFolder
        mvarGroupLevelDepth = MyLevelDepth
        ' The subgroup collection is given this group as its parent, so its IsSubgroup is true and
        ' its ParentGroup returns this group.
        mvarKpiSubGroups = New KPIGroups(Me)
        mvarKpis = New KPIs(Cube)
    End Sub
    ' *************************************************************************************


    ' *************************************************************************************
    '       PROPERTIES
    ' *************************************************************************************
    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.KPIGroup
        End Get
    End Property

    Public ReadOnly Property KpiSubGroups As KPIGroups
        Get
            Return mvarKpiSubGroups
        End Get
    End Property

    Public ReadOnly Property KpiGroups As KPIGroups
        Get
            Return mvarKpiGroups
        End Get
    End Property

    Public ReadOnly Property Kpis As KPIs
        Get
            Return mvarKpis
        End Get
    End Property



    '***** Cube
    Public ReadOnly Property Cube As Cube
        Get
            Return mvarKpiGroups.Cube
        End Get
    End Property

    '***** Database
    Public ReadOnly Property Database As Database
        Get
            Return mvarKpiGroups.Database
        End Get
    End Property

    '***** Server
    Public ReadOnly Property Server As Server
        Get
            Return mvarKpiGroups.Server
        End Get
    End Property

    '***** Client
    Public ReadOnly Property Client As Client
        Get
            Return mvarKpiGroups.Client
        End Get
    End Property

    '***** ParentPath
    Public ReadOnly Property ParentPath() As String
        Get
            Dim MyIndex As Integer
            Dim MyParentPath As String

            MyParentPath = DisplayFolder
            MyIndex = MyParentPath.LastIndexOf("\"c)
            If MyIndex >= 0 Then
                MyParentPath = Left(MyParentPath, MyIndex)
            Else
                MyParentPath = ""
            End If
            Return MyParentPath
        End Get
    End Property

    Public ReadOnly Property DisplayFolder() As String
        Get
            Return mvarDisplayFolder
        End Get
    End Property

    ''' <summary>
    ''' True only when at least one subgroup has been added to KpiSubGroups.
    ''' </summary>
    Public ReadOnly Property HasSubgroups As Boolean
        Get
            Return mvarKpiSubGroups.Count > 0
        End Get
    End Property

    Public ReadOnly Property GroupLevelDepth() As Integer
        Get
            Return mvarGroupLevelDepth
        End Get
    End Property

    '***** Name
    Public ReadOnly Property DisplayName() As String
        Get
            Return mvarDisplayName
        End Get
    End Property
    ' *************************************************************************************


    ' *************************************************************************************
    '       OBJECT COMMON PROPERTIES
    ' *************************************************************************************
    '***** Tooltip
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            If mvarShortTooltip.Equals(String.Empty) Then
                mvarShortTooltip = mvarShortTooltip & "Server name: " & Server.DisplayName & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Database name: " & Database.Name & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Cube name: " & Cube.Name & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "KPI group name: " & DisplayName & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "KPIs: " & Kpis.Count.ToString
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
    ' *************************************************************************************

End Class
