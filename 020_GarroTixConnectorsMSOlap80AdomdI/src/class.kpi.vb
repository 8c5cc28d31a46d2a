' Wraps one ADOMD.NET KPI of a cube. It holds the KPI's caption, display folder and expression
' texts, and answers where the KPI sits: parent, children, siblings and top-level ancestor are all
' found by scanning the owning cube's KPI list and matching ADOMD parent references. The display
' folder is split on backslashes to give a depth and path pieces. The class also builds MDX asking
' for the KPI's value, goal, status, trend and weight, runs it through the cube with or without a
' WHERE filter, and packs the cells into a KPIResult. Tooltip text and a lazily built set of
' KPIMember objects serve display code.
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports Microsoft.AnalysisServices.AdomdClient

Public Class KPI
    Inherits BaseObject

    ''' <summary>
    ''' Positions of the five KPI cells in a cellset from KPIMdxExpression, in the order that
    ''' expression lists them: value, goal, status, trend, weight.
    ''' </summary>
    Private Const CELL_INDEX_VALUE = 0
    Private Const CELL_INDEX_GOAL = 1
    Private Const CELL_INDEX_STATUS = 2
    Private Const CELL_INDEX_TREND = 3
    Private Const CELL_INDEX_WEIGHT = 4

    Private mvarCube As Cube
    ''' <summary>
    ''' Set only by the constructor that takes the owning KPIs collection; the cube-based
    ''' constructor leaves it Nothing.
    ''' </summary>
    Private mvarKPIs As KPIs
    Private mvarAdoMdKPI As Microsoft.AnalysisServices.AdomdClient.Kpi
    Private mvarDisplayFolder As String
    Private mvarCaption As String
    Private mvarParentPath As String
    Private mvarPath As String
    ''' <summary>
    ''' Number of backslash-separated folder levels, computed by GetGroupLevelDepth; 0 when the
    ''' display folder is empty.
    ''' </summary>
    Private mvarGroupLevelDepth As Integer
    Private mvarDescription As String
    Private mvarStatusExpression As String
    Private mvarValueExpression As String
    Private mvarWeightExpression As String
    Private mvarTrendExpression As String
    Private mvarGoalExpression As String
    Private mvarStatusGraphic As String
    Private mvarTrendGraphic As String
    Private mvarMeasureGroupName As String

    Private mvarExtraSpace As String
    Private mvarRowIndex As Integer

    ''' <summary>
    ''' Cleared at the start of each query so it only reflects that call; the unfiltered query hands
    ''' it to Cube.ExecuteCellSet.
    ''' </summary>
    Private mvarErrorInfo As VirtualErrorInfoBase = Nothing

    ' *************************************************************************************
    '       METHODS/FUNCTIONS
    ' *************************************************************************************
    Public Sub New(ByRef MyCube As Cube, ByVal MyAdoMdKPI As Microsoft.AnalysisServices.AdomdClient.Kpi)

        mvarCube = MyCube
        mvarDisplayFolder = String.Empty
        mvarCaption = String.Empty
        mvarParentPath = String.Empty
        mvarPath = String.Empty
        mvarGroupLevelDepth = 0
        mvarDescription = String.Empty
        mvarStatusExpression = String.Empty
        mvarValueExpression = String.Empty
        mvarWeightExpression = String.Empty
        mvarStatusGraphic = String.Empty
        mvarTrendGraphic = String.Empty
        mvarTrendExpression = String.Empty
        mvarGoalExpression = String.Empty
        mvarMeasureGroupName = String.Empty

        mvarExtraSpace = String.Empty

        mvarAdoMdKPI = MyAdoMdKPI

    End Sub

    ''' <summary>
    ''' Collection-based constructor: takes the cube from the collection and copies caption and
    ''' display folder from the ADOMD KPI, then derives the depth and fills the tooltip fields.
    ''' </summary>
    Public Sub New(ByRef MyKPIs As KPIs, ByVal MyAdoMdKPI As Microsoft.AnalysisServices.AdomdClient.Kpi)
        mvarCube = MyKPIs.Cube
        mvarDisplayFolder = String.Empty
        mvarCaption = String.Empty
        mvarParentPath = String.Empty
        mvarPath = String.Empty
        mvarGroupLevelDepth = 0
        mvarDescription = String.Empty

        mvarKPIs = MyKPIs
        mvarAdoMdKPI = MyAdoMdKPI

        mvarCube = MyKPIs.Cube
        mvarDisplayFolder = mvarAdoMdKPI.DisplayFolder
        mvarCaption = mvarAdoMdKPI.Caption

        mvarParentPath = String.Empty
        mvarPath = String.Empty
        mvarStatusExpression = String.Empty
        mvarValueExpression = String.Empty
        mvarWeightExpression = String.Empty
        mvarStatusGraphic = String.Empty
        mvarTrendGraphic = String.Empty
        mvarTrendExpression = String.Empty
        mvarGoalExpression = String.Empty
        mvarMeasureGroupName = String.Empty

        mvarExtraSpace = String.Empty

        ' Must run after mvarDisplayFolder is set above, because the depth is counted from the
        ' DisplayFolder property.
        GetGroupLevelDepth()

        ' Reading ShortTooltip here already needs Server, Database and Cube to be reachable
        ' through the cube, and it scans Cube.KPIs for a parent, so the cube's KPI list must be
        ' usable at this point.
        mvarShortTooltip = ShortTooltip
        mvarLongTooltip = LongTooltip
    End Sub
    ' *************************************************************************************


    ' *************************************************************************************
    '       PROPERTIES
    ' *************************************************************************************
    Public Overrides ReadOnly Property ObjectType As ObjectTypeEnum
        Get
            Return ObjectTypeEnum.KPI
        End Get
    End Property

    Public Property RowIndex As Integer
        Get
            Return mvarRowIndex
        End Get
        Set(value As Integer)
            mvarRowIndex = value
        End Set
    End Property

    Public Property ExtraSpace As String
        Get
            Return mvarExtraSpace
        End Get
        Set(value As String)
            mvarExtraSpace = value
        End Set
    End Property

    Public Property MeasureGroupName As String
        Get
            Return mvarMeasureGroupName
        End Get
        Set(value As String)
            mvarMeasureGroupName = value
        End Set
    End Property

    Public Property GoalExpression As String
        Get
            Return mvarGoalExpression
        End Get
        Set(value As String)
            mvarGoalExpression = value
        End Set
    End Property

    Public Property TrendExpression As String
        Get
            Return mvarTrendExpression
        End Get
        Set(value As String)
            mvarTrendExpression = value
        End Set
    End Property

    Public Property StatusExpression As String
        Get
            Return mvarStatusExpression
        End Get
        Set(value As String)
            mvarStatusExpression = value
        End Set
    End Property

    Public Property ValueExpression As String
        Get
            Return mvarValueExpression
        End Get
        Set(value As String)
            mvarValueExpression = value
        End Set
    End Property

    Public Property WeightExpression As String
        Get
            Return mvarWeightExpression
        End Get
        Set(value As String)
            mvarWeightExpression = value
        End Set
    End Property

    Public Property Description As String
        Get
            Return mvarDescription
        End Get
        Set(value As String)
            mvarDescription = value
        End Set
    End Property

    Public Property StatusGraphic As String
        Get
            Return mvarStatusGraphic
        End Get
        Set(value As String)
            mvarStatusGraphic = value
        End Set
    End Property

    Public Property TrendGraphic As String
        Get
            Return mvarTrendGraphic
        End Get
        Set(value As String)
            mvarTrendGraphic = value
        End Set
    End Property

    ' ----- Name
    Public ReadOnly Property DisplayName() As String
        Get
            Return mvarCaption
        End Get
    End Property
    Public Property Caption() As String
        Get
            Return mvarCaption
        End Get
        Set(value As String)
            mvarCaption = value
        End Set
    End Property

    ' ----- DisplayFolder
    Public Property DisplayFolder() As String
        Get
            Return mvarDisplayFolder
        End Get
        Set(value As String)
            mvarDisplayFolder = value
        End Set
    End Property

    ' ----- ParentPath
    Public Property ParentPath() As String
        Get
            Return mvarParentPath
        End Get
        Set(value As String)
            mvarParentPath = value
        End Set
    End Property

    ' ----- Path
    Public Property Path() As String
        Get
            Return mvarPath
        End Get
        Set(value As String)
            mvarPath = value
        End Set
    End Property

    ' ----- GroupLevelDepth
    Public Property GroupLevelDepth() As Integer
        Get
            Return mvarGroupLevelDepth
        End Get
        Set(value As Integer)
            mvarGroupLevelDepth = value
        End Set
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

    ' ----- AdoMdKPI
    Public ReadOnly Property AdoMdKPI() As Microsoft.AnalysisServices.AdomdClient.Kpi
        Get
            Return mvarAdoMdKPI
        End Get
    End Property

    ''' <summary>
    ''' Finds the wrapper whose ADOMD object is the very same instance (Is) as this KPI's ADOMD
    ''' parent, scanning Cube.KPIs from the start. Returns Nothing when there is no ADOMD parent or
    ''' when no wrapper in Cube.KPIs holds it.
    ''' </summary>
    Public ReadOnly Property ParentKPI As KPI
        Get
            If mvarAdoMdKPI.ParentKpi IsNot Nothing Then
                For Each MyKPI As KPI In Cube.KPIs
                    If MyKPI.AdoMdKPI Is mvarAdoMdKPI.ParentKpi Then
                        Return MyKPI
                    End If
                Next
            End If

            Return Nothing
        End Get
    End Property

    Public ReadOnly Property HasParent As Boolean
        Get
            Return ParentKPI IsNot Nothing
        End Get
    End Property

    ''' <summary>
    ''' Each candidate's ParentKPI is itself a scan of Cube.KPIs, so this costs one full scan per
    ''' KPI in the cube.
    ''' </summary>
    Public ReadOnly Property HasChildren As Boolean
        Get
            For Each MyKPI As KPI In Cube.KPIs
                If (MyKPI IsNot Me) AndAlso (MyKPI.ParentKPI Is Me) Then
                    Return True
                End If
            Next

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Looks only through the parent's children, so a top-level KPI never has siblings here, even
    ''' if other top-level KPIs exist.
    ''' </summary>
    Public ReadOnly Property HasSiblings As Boolean
        Get
            If HasParent Then
                For Each MyKPI As KPI In ParentKPI.ChildKPIs
                    If MyKPI IsNot Me Then
                        Return True
                    End If
                Next
            End If

            Return False
        End Get
    End Property

    ' ----- KPIGroup
    Public ReadOnly Property KPIGroup() As KPIGroup
        Get
            Return Cube.FindKPIGroup(Me)
        End Get
    End Property


    ' ----- ParentKPIs
    Public ReadOnly Property ParentKPIs() As KPIs
        Get
            Dim i As Integer
            Dim MyKPIs As KPIs 'used to re-order the kpis from top level to child level
            Dim MyTempKPIs As New KPIs(Cube)
            Dim MyKPI As KPI

            MyKPIs = New KPIs(Cube)
            MyKPI = Me

            If HasParent Then
                Do While Not MyKPI.ParentKPI Is Nothing
                    MyTempKPIs.Add(MyKPI)
                    MyKPI = MyKPI.ParentKPI
                Loop

                For i = MyTempKPIs.Count - 1 To 0 Step -1
                    MyKPIs.Add(MyTempKPIs(i))
                Next i
            End If

            ParentKPIs = MyKPIs
        End Get
    End Property

    ' ----- ChildKPIs
    Public ReadOnly Property ChildKPIs() As KPIs
        Get
            Dim MyKPIs As New KPIs(Cube)
            Dim MyKPI As KPI

            For Each MyKPI In Cube.KPIs
                If (MyKPI IsNot Me) AndAlso (MyKPI.ParentKPI Is Me) Then
                    MyKPIs.Add(MyKPI)
                End If
            Next

            ChildKPIs = MyKPIs
        End Get
    End Property

    ' ----- SiblingKPIs
    Public ReadOnly Property SiblingKPIs() As KPIs
        Get
            Dim MySiblings As New KPIs(Cube)
            Dim MyKPI As KPI

            MyKPI = Me
            If HasSiblings Then
                For Each MyKPI In ParentKPI.ChildKPIs
                    If MyKPI IsNot Me Then
                        MySiblings.Add(MyKPI)
                    End If
                Next
            End If

            SiblingKPIs = MySiblings
        End Get
    End Property

    ''' <summary>
    ''' Returns this KPI itself when it has no parent.
    ''' </summary>
    Public ReadOnly Property TopLevelKPI As KPI
        Get
            Dim MyKPI As KPI = Me

            Do While MyKPI.ParentKPI IsNot Nothing
                MyKPI = MyKPI.ParentKPI
            Loop

            Return MyKPI
        End Get
    End Property


    ''' <summary>
    ''' Name is placed between double quotes (Chr(34)) as the string argument of the MDX KPIValue
    ''' function; the four properties below do the same for goal, status, trend and weight.
    ''' </summary>
    Public ReadOnly Property KPIMdxValueExpression As String
        Get
            Return "KPIValue(" + Chr(34) + Name + Chr(34) + ")"
        End Get
    End Property

    Public ReadOnly Property KPIMdxGoalExpression As String
        Get
            Return "KPIGoal(" + Chr(34) + Name + Chr(34) + ")"
        End Get
    End Property

    Public ReadOnly Property KPIMdxStatusExpression As String
        Get
            Return "KPIStatus(" + Chr(34) + Name + Chr(34) + ")"
        End Get
    End Property

    Public ReadOnly Property KPIMdxTrendExpression As String
        Get
            Return "KPITrend(" + Chr(34) + Name + Chr(34) + ")"
        End Get
    End Property

    Public ReadOnly Property KPIMdxWeightExpression As String
        Get
            Return "KPIWeight(" + Chr(34) + Name + Chr(34) + ")"
        End Get
    End Property

    ''' <summary>
    ''' Five KPI function calls, one per line, separated by commas with none after the last, so the
    ''' text can sit directly inside the set braces of the SELECT built in GetDefaultResult and
    ''' GetResult. Their order fixes the cell order read back there.
    ''' </summary>
    Public ReadOnly Property KPIMdxExpression As String
        Get
            Dim MyMdxExpresssion As String

            MyMdxExpresssion = ""
            MyMdxExpresssion = MyMdxExpresssion & "KPIValue(" + Chr(34) + Name + Chr(34) + "),"
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & "KPIGoal(" + Chr(34) + Name + Chr(34) + "),"
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & "KPIStatus(" + Chr(34) + Name + Chr(34) + "),"
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & "KPITrend(" + Chr(34) + Name + Chr(34) + "),"
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & "KPIWeight(" + Chr(34) + Name + Chr(34) + ")"

            Return MyMdxExpresssion
        End Get
    End Property

    ''' <summary>
    ''' Same five parts in the same order as KPIMdxExpression, but as measure names, e.g. Name
    ''' "Sales" gives [Measures].[Sales Value] through [Measures].[Sales Weight].
    ''' </summary>
    Public ReadOnly Property KPIMeasuresMdxExpression As String
        Get
            Dim MyMdxExpresssion As String

            MyMdxExpresssion = ""
            MyMdxExpresssion = MyMdxExpresssion & KPIMeasureNameValue & ","
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & KPIMeasureNameGoal & ","
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & KPIMeasureNameStatus & ","
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & KPIMeasureNameTrend & ","
            MyMdxExpresssion = MyMdxExpresssion & vbCrLf
            MyMdxExpresssion = MyMdxExpresssion & KPIMeasureNameWeight

            Return MyMdxExpresssion
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameValue As String
        Get
            Return String.Concat("[Measures].[", Name, " Value]")
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameGoal As String
        Get
            Return String.Concat("[Measures].[", Name, " Goal]")
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameStatus As String
        Get
            Return String.Concat("[Measures].[", Name, " Status]")
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameTrend As String
        Get
            Return String.Concat("[Measures].[", Name, " Trend]")
        End Get
    End Property

    Public ReadOnly Property KPIMeasureNameWeight As String
        Get
            Return String.Concat("[Measures].[", Name, " Weight]")
        End Get
    End Property
    ' *************************************************************************************


    ' *************************************************************************************
    '       METHODS/FUNCTIONS
    ' *************************************************************************************
    ' ----- GetPathElement
    Public Function GetPathElement(ByVal Index As Integer) As String
        Dim MyDisplayFolder As String
        Dim MyChunks() As String

        MyDisplayFolder = DisplayFolder
        If MyDisplayFolder.Length = 0 Then
            Return ""
        End If

        MyChunks = MyDisplayFolder.Split("\"c)
        Index = Index - 1
        If Not (((Index >= MyChunks.GetLowerBound(0)) AndAlso (Index <= MyChunks.GetUpperBound(0))) = True) Then
            Return ""
        End If

        MyDisplayFolder = MyChunks(Index)
        Return MyDisplayFolder
    End Function

    ''' <summary>
    ''' Index is 0-based, unlike GetPathElement, and the result is the folder prefix up to and
    ''' including that piece. Empty pieces from doubled backslashes are dropped: "A\\B\C" splits
    ''' into A, "", B, C, and Index 2 gives "A\B".
    ''' </summary>
    Public Function GetPathPart(ByVal Index As Integer) As String
        Dim MyDisplayFolder As String
        Dim MyChunks() As String
        Dim MyIndex As Integer

        MyDisplayFolder = DisplayFolder
        If MyDisplayFolder.Length = 0 Then
            Return ""
        End If

        MyChunks = MyDisplayFolder.Split("\"c)
        If Not (((Index >= MyChunks.GetLowerBound(0)) AndAlso (Index <= MyChunks.GetUpperBound(0))) = True) Then
            Return ""
        End If

        MyDisplayFolder = ""
        ' Walks backwards and prepends each piece followed by a backslash, which keeps the
        ' original order; the trailing backslash is cut off below.
        For MyIndex = Index To 0 Step -1
            If MyChunks(MyIndex) <> "" Then
                MyDisplayFolder = MyChunks(MyIndex) + "\" + MyDisplayFolder
            End If
        Next

        If MyDisplayFolder.Length > 0 Then
            MyDisplayFolder = Left(MyDisplayFolder, MyDisplayFolder.Length - 1)
        End If
        Return MyDisplayFolder
    End Function

    ''' <summary>
    ''' Depth is the number of backslashes plus one: "A\B\C" has two, giving 3, and "A" gives 1. A
    ''' trailing backslash counts too, so "A\" gives 2. An empty folder gives 0.
    ''' </summary>
    Private Sub GetGroupLevelDepth()
        Dim MyDisplayFolder As String
        Dim MyCurrentIndex As Integer
        Dim MyGroupLevelDepth As Integer
        Dim MyNextIndex As Integer

        MyDisplayFolder = DisplayFolder
        MyGroupLevelDepth = 0
        If MyDisplayFolder = "" Then
            mvarGroupLevelDepth = 0
            Return
        End If

        MyCurrentIndex = MyDisplayFolder.IndexOf("\", 0)
        Do While MyCurrentIndex >= 0
            MyGroupLevelDepth = MyGroupLevelDepth + 1
            MyNextIndex = MyCurrentIndex + 1
            MyCurrentIndex = MyDisplayFolder.IndexOf("\", MyNextIndex)
        Loop

        mvarGroupLevelDepth = MyGroupLevelDepth + 1
    End Sub


    ''' <summary>
    ''' An empty filter routes to the unfiltered query; any other text is appended after WHERE.
    ''' </summary>
    Public Function Result(ByVal MyFilterExpression As String) As KPIResult
        Return GetResult(MyFilterExpression)
    End Function

    ''' <summary>
    ''' Queries the five KPI functions on axis 0 from the cube with no slicer, and returns Nothing
    ''' when ExecuteCellSet gives no cellset.
    ''' </summary>
    Private Function GetDefaultResult() As KPIResult
        Dim MyCellSet As CellSet
        Dim MyFormattedGoal As String
        Dim MyFormattedValue As String
        Dim MyValue As Object
        Dim ErrorEncountered As Boolean
        Dim MyKPIResult As KPIResult
        Dim MyMdxExpression As String
        Dim MyCellValue As Object = Nothing
        Dim MyStatus As Integer
        Dim MyTrend As Integer
        Dim MyWeight As Double


        ErrorEncountered = False
        mvarErrorInfo = Nothing

        MyMdxExpression = ""
        MyMdxExpression = MyMdxExpression & "SELECT " & vbCrLf
        MyMdxExpression = MyMdxExpression & "{" & vbCrLf
        MyMdxExpression = MyMdxExpression & KPIMdxExpression & vbCrLf
        MyMdxExpression = MyMdxExpression & "}" & vbCrLf
        MyMdxExpression = MyMdxExpression & "ON AXIS(0)" & vbCrLf
        MyMdxExpression = MyMdxExpression & "FROM" & vbCrLf
        MyMdxExpression = MyMdxExpression & "[" & Cube.Name & "]"
        MyCellSet = Cube.ExecuteCellSet(MyMdxExpression, mvarErrorInfo)
        If MyCellSet IsNot Nothing Then
            ' Cells are read by position in KPIMdxExpression order. Status and trend are converted
            ' from Object to Integer, so an empty cell (Nothing) becomes 0. The raw goal value is
            ' kept in MyValue and passed to KPIResult after the raw value cell.
            MyCellValue = MyCellSet.Cells.Item(0).Value
            MyFormattedValue = MyCellSet.Cells.Item(0).FormattedValue
            MyValue = MyCellSet.Cells.Item(1).Value
            MyFormattedGoal = MyCellSet.Cells.Item(1).FormattedValue
            MyStatus = MyCellSet.Cells.Item(2).Value
            MyTrend = MyCellSet.Cells.Item(3).Value
            ' With fewer than five cells the weight falls back to 1.
            If MyCellSet.Cells.Count > 4 Then
                MyWeight = MyCellSet.Cells.Item(4).Value
            Else
                MyWeight = 1
            End If

            MyKPIResult = New KPIResult(Me, MyCellValue, MyValue, MyFormattedValue, MyFormattedGoal, MyStatus, MyTrend, MyWeight)
            Return MyKPIResult
        End If

        Return Nothing
    End Function


    ''' <summary>
    ''' Builds the same query as GetDefaultResult plus a WHERE clause. It reads the cells
    ''' identically but passes Nothing instead of mvarErrorInfo to ExecuteCellSet.
    ''' </summary>
    Private Function GetResult(ByVal MyFilterExpression As String) As KPIResult
        Dim MyCellSet As CellSet
        Dim MyFormattedGoal As String
        Dim MyFormattedValue As String
        Dim MyValue As Object
        Dim ErrorEncountered As Boolean
        Dim MyKPIResult As KPIResult
        Dim MyMdxExpression As String
        Dim MyCellValue As Object
        Dim MyStatus As Integer
        Dim MyTrend As Integer
        Dim MyWeight As Double
        If MyFilterExpression = "" Then
            Return GetDefaultResult()
        End If

        ErrorEncountered = False
        mvarErrorInfo = Nothing

        MyCellValue = Nothing

        MyMdxExpression = ""
        MyMdxExpression = MyMdxExpression & "SELECT " & vbCrLf
        MyMdxExpression = MyMdxExpression & "{" & vbCrLf
        MyMdxExpression = MyMdxExpression & KPIMdxExpression & vbCrLf
        MyMdxExpression = MyMdxExpression & "}" & vbCrLf
        MyMdxExpression = MyMdxExpression & "ON AXIS(0)" & vbCrLf
        MyMdxExpression = MyMdxExpression & "FROM" & vbCrLf
        MyMdxExpression = MyMdxExpression & "[" & Cube.Name & "]" & vbCrLf
        MyMdxExpression = MyMdxExpression & "WHERE" & vbCrLf
        ' The filter text is inserted verbatim.
        MyMdxExpression = MyMdxExpression & MyFilterExpression

        MyCellSet = Cube.ExecuteCellSet(MyMdxExpression, Nothing)
        If MyCellSet IsNot Nothing Then
            MyCellValue = MyCellSet.Cells.Item(0).Value
            MyFormattedValue = MyCellSet.Cells.Item(0).FormattedValue
            MyValue = MyCellSet.Cells.Item(1).Value
            MyFormattedGoal = MyCellSet.Cells.Item(1).FormattedValue
            MyStatus = MyCellSet.Cells.Item(2).Value
            MyTrend = MyCellSet.Cells.Item(3).Value
            If MyCellSet.Cells.Count > 4 Then
                MyWeight = MyCellSet.Cells.Item(4).Value
            Else
                MyWeight = 1
            End If


            MyKPIResult = New KPIResult(Me, MyCellValue, MyValue, MyFormattedValue, MyFormattedGoal, MyStatus, MyTrend, MyWeight)
            Return MyKPIResult
        End If

        Return Nothing
    End Function

    ' *************************************************************************************


    ' *************************************************************************************
    '       OBJECT COMMON PROPERTIES
    ' *************************************************************************************

    '***** Tooltip
    Public Overrides ReadOnly Property ShortTooltip As String
        Get
            mvarShortTooltip = ""
            mvarShortTooltip = mvarShortTooltip & "Server name: " & Server.DisplayName & vbCrLf
            mvarShortTooltip = mvarShortTooltip & "Database name: " & Database.Name & vbCrLf
            mvarShortTooltip = mvarShortTooltip & "Cube name: " & Cube.Name & vbCrLf
            mvarShortTooltip = mvarShortTooltip & "Display Folder: " & DisplayFolder & vbCrLf
            mvarShortTooltip = mvarShortTooltip & "KPI: " & DisplayName
            If Not MeasureGroupName.Equals(String.Empty) Then
                mvarShortTooltip = mvarShortTooltip & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Measure Group: " & MeasureGroupName
            End If

            If ParentKPI IsNot Nothing Then
                mvarShortTooltip = mvarShortTooltip & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Parent KPI: " & ParentKPI.DisplayName
            End If
            If Description IsNot Nothing Then
                mvarShortTooltip = mvarShortTooltip & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Description: " & Description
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


    Private mvarKPIMembers As KPIMembers
    ''' <summary>
    ''' Built once on first read with five entries (All, Goal, Status, Trend, Value) and then
    ''' returned from the cache while it is non-empty. If any KPIMember constructor throws, the
    ''' collection is replaced by an empty one, so the next read tries again.
    ''' </summary>
    Public ReadOnly Property KPIMembers() As KPIMembers
        Get
            If mvarKPIMembers Is Nothing Then
                mvarKPIMembers = New KPIMembers
            End If

            If mvarKPIMembers.Count > 0 Then
                Return mvarKPIMembers
            End If

            Try

                Dim MyKPIMember As KPIMember

                MyKPIMember = New KPIMember(Me, KPIMember.CPOption.CPOption_All)
                mvarKPIMembers.Add(MyKPIMember)

                MyKPIMember = New KPIMember(Me, KPIMember.CPOption.CPOption_Goal)
                mvarKPIMembers.Add(MyKPIMember)

                MyKPIMember = New KPIMember(Me, KPIMember.CPOption.CPOption_Status)
                mvarKPIMembers.Add(MyKPIMember)

                MyKPIMember = New KPIMember(Me, KPIMember.CPOption.CPOption_Trend)
                mvarKPIMembers.Add(MyKPIMember)

                MyKPIMember = New KPIMember(Me, KPIMember.CPOption.CPOption_Value)
                mvarKPIMembers.Add(MyKPIMember)

            Catch ex As Exception
                mvarKPIMembers = New KPIMembers
            End Try

            Return mvarKPIMembers
        End Get

    End Property


End Class
