' Shows the KPIs of an OLAP cube as an indented six-column table in a C1FlexGrid. DisplayKPIs
' prepares the header row and two named cell styles. AddKPIs then walks groups, subgroups,
' ungrouped KPIs and child KPIs through AddKPIGroup, AddKPI, AddKPIParent and the two-argument
' AddKPIs. Each item is inserted as a grid row right under its parent, and a KPISetter goes at the
' same position in a parallel list. When the walk ends, the grid is wiped and rebuilt from that
' list, and each KPI's result fills the value, goal, status and trend cells, with progress and
' failure reported through ProperyChanged.
Imports C1.Win.C1FlexGrid
Imports System.Collections.Generic
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Public Class ControlKPITableSource
    Inherits SuperHeaderControl

    ''' <summary>
    ''' Raised only through OnPropertyChanged; within this class DisplayKPIs fires ExecutingQuery
    ''' first and then either ExecutionCompleted or ErrorQuery.
    ''' </summary>
    Public Event ProperyChanged As PropertyChangeHandler

    ''' <summary>
    ''' One indent level of five spaces; GetSpace repeats it once per depth level, and each child
    ''' KPI appends one more block to its parent's ExtraSpace.
    ''' </summary>
    Protected Const KPI_SPACE As String = "     "

    ''' <summary>
    ''' Passed to the base Recalculate in place of that method's own argument, so header display
    ''' always follows this field.
    ''' </summary>
    Protected mvarShowHeaders As Boolean
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean

    ' THE PROPERTIES OF THE USER CONTROL TO SET THE CONTENTS OF THE QUERY RESULT 
    Protected Friend mvarCube As Cube

    ''' <summary>
    ''' Ordered list of KPISetter entries kept parallel to the grid rows during the build. Entry 0
    ''' is the cube and lines up with header row 0, and every later insert uses the same position as
    ''' the matching grid AddItem, so list order equals row order when the rebuild reads it.
    ''' </summary>
    Private Class KPISetters
        Inherits CollectionBase

        ''' <summary>
        ''' Appends only when no entry has the same ID, compared case-insensitively; the build path
        ''' uses Insert instead, which adds without this check.
        ''' </summary>
        Public Function Add(ByVal MyCategory As KPISetter) As Integer
            If Me.CheckingExistingItem(MyCategory.ID) = False Then
                Call Me.Insert(Me.List.Count, MyCategory)
                Return (Me.List.Count - 1)
            Else
                Return Me.IndexOf(MyCategory)
            End If
        End Function
        Public Sub Insert(ByVal MyIndex As Integer, ByVal MyCategory As KPISetter)
            Call Me.List.Insert(MyIndex, MyCategory)
        End Sub
        Default Public ReadOnly Property Item(ByVal Index As Integer) As KPISetter
            Get
                Return CType(Me.List.Item(Index), KPISetter)
            End Get
        End Property
        ''' <summary>
        ''' Case-insensitive lookup by ID that returns Nothing when no entry matches; with a
        ''' non-empty list a Nothing argument throws on ToUpper.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal MyNetworkName As String) As KPISetter
            Get
                Dim MyEnumerator As IEnumerator = Me.List.GetEnumerator
                Dim MyElement As KPISetter

                Do While (MyEnumerator.MoveNext)
                    MyElement = CType(MyEnumerator.Current, KPISetter)
                    If MyElement.ID.ToUpper.Equals(MyNetworkName.ToUpper) Then
                        Return MyElement
                    End If
                Loop

                Return Nothing
            End Get
        End Property
        Public Sub Remove(ByVal Category As KPISetter)
            Call Me.List.Remove(Category)
        End Sub
        Public Function Contains(ByVal Category As KPISetter) As Boolean
            Return Me.List.Contains(Category)
        End Function
        ''' <summary>
        ''' Linear scan with upper-cased comparison, so IDs that differ only in case count as
        ''' duplicates; an empty list returns False at once.
        ''' </summary>
        Private Function CheckingExistingItem(ByVal Key As String) As Boolean
            Dim I As Integer
            Dim LL As KPISetter

            If Me.Count <= 0 Then
                Return False
            End If

            For I = 0 To (Me.Count - 1)
                LL = Me.Item(I)
                If LL.ID.ToUpper.Equals(Key.ToUpper) Then
                    Return True
                End If
            Next

            Return False
        End Function
        Protected Overridable Overloads Function IndexOf(ByVal MyValue As Object) As Integer
            Return Me.List.IndexOf(MyValue)
        End Function
    End Class
    ''' <summary>
    ''' One entry per displayed item: KPI holds the Cube, KPIGroup or KPI object, Space is the
    ''' indent prefix written before its name, and ID is the item's ObjectID. The rebuild loop
    ''' orders rows by list position, not by Index.
    ''' </summary>
    Private Class KPISetter
        Private mvarIndex As Integer = 0
        Private mvarKPI As Object = Nothing
        Private mvarSpace As String = String.Empty
        ''' <summary>
        ''' Default ID is a fresh GUID string, so entries made with the parameterless constructor
        ''' get distinct keys; the four-argument constructor overwrites it.
        ''' </summary>
        Private mvarID As String = GarroTix.Strings.GuidHelper.GetGUID(False, False)

        Public Sub New()
            MyBase.New()
        End Sub
        Public Sub New(ByVal MyIndex As Integer, ByVal MyKPI As Object, ByVal MySpace As String, ByVal MyID As String)
            Me.New()

            mvarIndex = MyIndex
            mvarKPI = MyKPI
            mvarSpace = MySpace
            mvarID = MyID
        End Sub
        Public Property Index() As Integer
            Get
                Return mvarIndex
            End Get
            Set(ByVal Value As Integer)
                mvarIndex = Value
            End Set
        End Property
        Public Property KPI() As Object
            Get
                Return mvarKPI
            End Get
            Set(ByVal Value As Object)
                mvarKPI = Value
            End Set
        End Property
        Public Property Space() As String
            Get
                Return mvarSpace
            End Get
            Set(ByVal Value As String)
                mvarSpace = Value
            End Set
        End Property
        Public Property ID() As String
            Get
                Return mvarID
            End Get
            Set(ByVal Value As String)
                mvarID = Value
            End Set
        End Property
    End Class
    ''' <summary>
    ''' Recreated on every AddKPIs call, so entries never carry over from one display to the next.
    ''' </summary>
    Private mvarKPISetters As KPISetters

#Region " CONSTANT VALUES FOR KPI INFO IN THE FLEX GRID CONTROL "

    Protected Const GRID_KPI_GROUP_STYLE As String = "KPIGroupStyle"
    Protected Const GRID_KPI_STYLE As String = "KPIStyle"

    ''' <summary>
    ''' Resolved from the grid's style collection by name before each build; AddKPIGroup,
    ''' AddKPIParent and AddKPI skip styling while these are Nothing.
    ''' </summary>
    Protected csKPIGroupStyle As CellStyle
    Protected csKPIStyle As CellStyle

#End Region


    Public Sub New()
        MyBase.New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        mvarCube = Nothing
    End Sub

    ''' <summary>
    ''' Ignores MyShowHeaders and forwards mvarShowHeaders, then stretches the grid over
    ''' mvarPanelRect after the base call; returns early while the grid does not exist.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        Call MyBase.Recalculate(mvarShowHeaders)

        If GridQueryResults Is Nothing = True Then Exit Sub

        Dim MyPoint As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim MySize As New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        GridQueryResults.Location = MyPoint
        GridQueryResults.Size = MySize
    End Sub

    Public Overridable Property ShowHeaders() As Boolean
        Get
            Return mvarShowHeaders
        End Get
        Set(ByVal Value As Boolean)
            ' Relayout runs only on an actual change, so assigning the same value again costs
            ' nothing.
            If (mvarShowHeaders = Value) = False Then
                mvarShowHeaders = Value
                Me.Recalculate(True)
            End If
        End Set
    End Property
    Public Overridable Property ShowMenu() As Boolean
        Get
            Return mvarShowMenu
        End Get
        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property
    Public Overridable Property ShowToolTip() As Boolean
        Get
            Return mvarShowTooltip
        End Get
        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property
    ''' <summary>
    ''' Exposes the same grid instance that AddKPIs clears and refills, so anything a caller sets on
    ''' it can be overwritten by the next DisplayKPIs.
    ''' </summary>
    ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return GridQueryResults
        End Get
    End Property
    ''' <summary>
    ''' Stores the cube for AddKPIs and announces ExecutingQuery. When the cube has no KPIs, AddKPIs
    ''' exits before its rebuild, leaving the header-only grid written here.
    ''' </summary>
    Public Sub DisplayKPIs(ByRef MyCube As Cube)
        mvarCube = MyCube

        Try
            Call OnPropertyChanged(PropertyEnum.ExecutingQuery, Nothing)
            '
            ' Updating the StyleInfo
            '
            If (GridQueryResults.Styles(GRID_KPI_GROUP_STYLE) Is Nothing) = False Then
                csKPIGroupStyle = GridQueryResults.Styles(GRID_KPI_GROUP_STYLE)
            Else
                csKPIGroupStyle = GridQueryResults.Styles.Add(GRID_KPI_GROUP_STYLE)
                csKPIGroupStyle.Font = New System.Drawing.Font(GridQueryResults.Font, FontStyle.Regular)
                csKPIGroupStyle.BackColor = Color.LightSteelBlue
                csKPIGroupStyle.ForeColor = Color.Black
                csKPIGroupStyle.TextAlign = TextAlignEnum.LeftCenter
            End If
            If (GridQueryResults.Styles(GRID_KPI_STYLE) Is Nothing) = False Then
                csKPIStyle = GridQueryResults.Styles(GRID_KPI_STYLE)
            Else
                csKPIStyle = GridQueryResults.Styles.Add(GRID_KPI_STYLE)
                csKPIStyle.Font = New System.Drawing.Font(GridQueryResults.Font, FontStyle.Regular)
                csKPIStyle.BackColor = Color.White
                csKPIStyle.ForeColor = Color.Black
                csKPIStyle.TextAlign = TextAlignEnum.LeftCenter
            End If

            With GridQueryResults
                .BeginUpdate()
                ' Header row 0 is the anchor passed down to AddKPIs; every group and top-level KPI
                ' is inserted at its Index + 1.
                .Cols.Count = 6
                .Rows.Count = 1
                .Rows.Fixed = 1

                Dim MyRow As C1.Win.C1FlexGrid.Row = GridQueryResults.Rows(0)
                .Item(MyRow.Index, 0) = "Display Structure"
                .Item(MyRow.Index, 1) = "Value"
                .Item(MyRow.Index, 2) = "Goal"
                .Item(MyRow.Index, 3) = "Status"
                .Item(MyRow.Index, 4) = "Trend"
                .Item(MyRow.Index, 5) = "Weight"

                ' Exceptions inside AddKPIs are swallowed there, so a failed build still leads to
                ' ExecutionCompleted below.
                Call AddKPIs(MyRow)
                .EndUpdate()
            End With

            Call OnPropertyChanged(PropertyEnum.ExecutionCompleted, Nothing)
        Catch ex As Exception
            ' Reached only when something in this Try outside AddKPIs throws, such as the style or
            ' header setup.
            Call OnPropertyChanged(PropertyEnum.ErrorQuery, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' Maps a KPI's StatusGraphic name, compared case-insensitively, and the sign of the status
    ''' value to an index in ImageList16KPI. Each graphic owns three consecutive indexes: positive
    ''' gives the first, negative the second, zero the third. For Traffic Light, a status of 1 gives
    ''' 4, -1 gives 5 and 0 gives 6. A missing KPI, missing graphic or unrecognised name yields -1,
    ''' which the caller treats as no image.
    ''' </summary>
    Private Function GetStatusIndex16(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
        Dim MyIndex As Integer = -1

        If MyKPI Is Nothing = True Then
            Return MyIndex
        End If
        If MyKPI.StatusGraphic Is Nothing = True Then
            Return MyIndex
        End If

        Select Case MyKPI.StatusGraphic.ToUpper
            Case "Shapes".ToUpper
                If Value < 0 Then
                    MyIndex = 2
                ElseIf Value = 0 Then
                    MyIndex = 3
                Else
                    MyIndex = 1
                End If
            Case "Traffic Light".ToUpper
                If Value < 0 Then
                    MyIndex = 5
                ElseIf Value = 0 Then
                    MyIndex = 6
                Else
                    MyIndex = 4
                End If
            Case "Road Signs".ToUpper
                If Value < 0 Then
                    MyIndex = 8
                ElseIf Value = 0 Then
                    MyIndex = 9
                Else
                    MyIndex = 7
                End If
            Case "Gauge - Ascending".ToUpper
                If Value < 0 Then
                    MyIndex = 11
                ElseIf Value = 0 Then
                    MyIndex = 12
                Else
                    MyIndex = 10
                End If
            Case "Gauge - Descending".ToUpper
                If Value < 0 Then
                    MyIndex = 14
                ElseIf Value = 0 Then
                    MyIndex = 15
                Else
                    MyIndex = 13
                End If
            Case "Thermometer".ToUpper
                If Value < 0 Then
                    MyIndex = 17
                ElseIf Value = 0 Then
                    MyIndex = 18
                Else
                    MyIndex = 16
                End If
            Case "Cylinder".ToUpper
                If Value < 0 Then
                    MyIndex = 20
                ElseIf Value = 0 Then
                    MyIndex = 21
                Else
                    MyIndex = 19
                End If
            Case "Smiley Face".ToUpper
                If Value < 0 Then
                    MyIndex = 23
                ElseIf Value = 0 Then
                    MyIndex = 24
                Else
                    MyIndex = 22
                End If
            Case "Variance Arrow".ToUpper
                If Value < 0 Then
                    MyIndex = 26
                ElseIf Value = 0 Then
                    MyIndex = 27
                Else
                    MyIndex = 25
                End If
        End Select

        Return MyIndex
    End Function
    ''' <summary>
    ''' Same three-index scheme as GetStatusIndex16 for TrendGraphic, covering 28 to 39, but the
    ''' name comparison here is case-sensitive, so the text must match exactly; Standard Arrow with
    ''' a trend of -1 gives 29.
    ''' </summary>
    Private Function GetTrendIndex16(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
        Dim MyIndex As Integer = -1

        If MyKPI Is Nothing = True Then
            Return MyIndex
        End If
        If MyKPI.TrendGraphic Is Nothing = True Then
            Return MyIndex
        End If

        Select Case MyKPI.TrendGraphic
            Case "Standard Arrow"
                If Value < 0 Then
                    MyIndex = 29
                ElseIf Value = 0 Then
                    MyIndex = 30
                Else
                    MyIndex = 28
                End If
            Case "Status Arrow - Ascending"
                If Value < 0 Then
                    MyIndex = 32
                ElseIf Value = 0 Then
                    MyIndex = 33
                Else
                    MyIndex = 31
                End If
            Case "Status Arrow - Descending"
                If Value < 0 Then
                    MyIndex = 35
                ElseIf Value = 0 Then
                    MyIndex = 36
                Else
                    MyIndex = 34
                End If
            Case "Smiley Face"
                If Value < 0 Then
                    MyIndex = 38
                ElseIf Value = 0 Then
                    MyIndex = 39
                Else
                    MyIndex = 37
                End If
        End Select

        Return MyIndex
    End Function
    ''' <summary>
    ''' Builds the table in two passes. The first pass inserts rows for groups, ungrouped top-level
    ''' KPIs and their children into the grid while mirroring each insert in mvarKPISetters. The
    ''' second clears the grid and writes rows back in list order, filling the result columns. Any
    ''' exception ends the build silently.
    ''' </summary>
    Private Sub AddKPIs(ByRef MyRow As Row)
        Try
            If mvarCube Is Nothing = True Then Exit Sub
            If mvarCube.KPIs Is Nothing = True Then Exit Sub
            ' No KPIs at all leaves the grid exactly as DisplayKPIs set it, header only.
            If mvarCube.KPIs.Count <= 0 Then Exit Sub

            '
            ' Storage structure for handling info about groups and Kpis
            '
            mvarKPISetters = New KPISetters

            '
            ' Inserting the index of the row that corresponds to the name of the Cube
            '
            Dim MyCubeKPI As New KPISetter(0, mvarCube, String.Empty, mvarCube.ObjectID)
            ' The cube takes list position 0 to match header row 0, so Insert(Row.Index + 1) in
            ' the helpers lands at the same position in the list as in the grid; the rebuild loop
            ' starts at 1 to skip it.
            mvarKPISetters.Insert(0, MyCubeKPI)

            '
            ' Trying to get the KPI Groups
            '
            If Not mvarCube.KPIGroups Is Nothing Then
                If mvarCube.KPIGroups.Count > 0 Then
                    ' Groups go in first under row 0, and ungrouped KPIs below are then also
                    ' inserted at row 1, so they end up above the groups. Within any parent, each
                    ' later sibling is inserted directly under the parent and so sits above the
                    ' earlier ones.
                    Call AddKPIGroup(MyRow, mvarCube.KPIGroups)
                End If
            End If

            '
            ' Trying to get the ungrouped parent KPIs
            '
            If Not mvarCube.UngroupedKPIs Is Nothing Then
                If mvarCube.UngroupedKPIs.Count > 0 Then
                    Dim mvarKPI As KPI

                    For Each mvarKPI In mvarCube.UngroupedKPIs
                        ' Only KPIs without a parent start a branch here; child KPIs are reached
                        ' through AddKPI's recursion, so none is added twice.
                        If mvarKPI.ParentKPI Is Nothing = True Then
                            Call AddKPI(MyRow, mvarKPI)
                        End If
                    Next
                End If
            End If

            With GridQueryResults
                .BeginUpdate()
                ' The rows inserted during the first pass are discarded here; only their order,
                ' captured in mvarKPISetters, survives into the rebuilt grid.
                .Rows.Count = 0
                .Rows.Fixed = 0
                .Cols.Count = 0
                .Cols.Fixed = 0
                .Clear()

                .Cols.Count = 6
                .Rows.Count = 1
                .Rows.Fixed = 1

                .Item(.Rows.Count - 1, 0) = "Display Structure"
                .Item(.Rows.Count - 1, 1) = "Value"
                .Item(.Rows.Count - 1, 2) = "Goal"
                .Item(.Rows.Count - 1, 3) = "Status"
                .Item(.Rows.Count - 1, 4) = "Trend"
                .Item(.Rows.Count - 1, 5) = "Weight"

                '
                ' Updating the StyleInfo
                '
                If (GridQueryResults.Styles(GRID_KPI_GROUP_STYLE) Is Nothing) = False Then
                    csKPIGroupStyle = GridQueryResults.Styles(GRID_KPI_GROUP_STYLE)
                Else
                    csKPIGroupStyle = GridQueryResults.Styles.Add(GRID_KPI_GROUP_STYLE)
                    csKPIGroupStyle.Font = New System.Drawing.Font(GridQueryResults.Font, FontStyle.Regular)
                    csKPIGroupStyle.BackColor = Color.LightSteelBlue
                    csKPIGroupStyle.ForeColor = Color.Black
                    csKPIGroupStyle.TextAlign = TextAlignEnum.LeftCenter
                End If
                If (GridQueryResults.Styles(GRID_KPI_STYLE) Is Nothing) = False Then
                    csKPIStyle = GridQueryResults.Styles(GRID_KPI_STYLE)
                Else
                    csKPIStyle = GridQueryResults.Styles.Add(GRID_KPI_STYLE)
                    csKPIStyle.Font = New System.Drawing.Font(GridQueryResults.Font, FontStyle.Regular)
                    csKPIStyle.BackColor = Color.White
                    csKPIStyle.ForeColor = Color.Black
                    csKPIStyle.TextAlign = TextAlignEnum.LeftCenter
                End If


                '
                ' Executing the Results for each Kpi inside the Array
                ' 
                If mvarKPISetters.Count > 0 Then
                    Dim MyKPISetter As KPISetter
                    Dim I As Integer

                    For I = 1 To (mvarKPISetters.Count - 1)
                        MyKPISetter = mvarKPISetters.Item(I)

                        If MyKPISetter.KPI Is Nothing = False Then
                            Dim MyValue As Boolean

                            MyValue = True
                            ' Exact type checks: a KPIGroup entry becomes a styled name row with
                            ' image 0 and empty data cells, and a KPI entry becomes a name row
                            ' with image 37. Any other type writes no row.
                            If MyValue = (MyKPISetter.KPI.GetType Is GetType(KPIGroup)) Then
                                .Rows.Count += 1
                                .Item(.Rows.Count - 1, 0) = MyKPISetter.Space & CType(MyKPISetter.KPI, KPIGroup).Name
                                If Not (csKPIGroupStyle Is Nothing) Then .Rows(.Rows.Count - 1).Style = csKPIGroupStyle
                                If Not (ImageList16Olap Is Nothing) Then .SetCellImage(.Rows.Count - 1, 0, ImageList16Olap.Images(0))
                            Else
                                If MyValue = (MyKPISetter.KPI.GetType Is GetType(KPI)) Then
                                    Dim MyNewKPI As KPI

                                    MyNewKPI = CType(MyKPISetter.KPI, KPI)
                                    .Rows.Count += 1
                                    .Item(.Rows.Count - 1, 0) = MyKPISetter.Space & MyNewKPI.DisplayName
                                    If Not (csKPIStyle Is Nothing) Then .Rows(.Rows.Count - 1).Style = csKPIStyle
                                    If Not (ImageList16Olap Is Nothing) Then .SetCellImage(.Rows.Count - 1, 0, ImageList16Olap.Images(37))

                                    ' Result failures are swallowed per KPI, so that row keeps its
                                    ' name and icon but leaves Value, Goal, Status and Trend
                                    ' empty, and the loop moves on.
                                    Try
                                        Dim MyResult As KPIResult

                                        ' The value column shows the formatted text, while the
                                        ' goal is written as returned.
                                        MyResult = MyNewKPI.Result(String.Empty)
                                        If MyResult Is Nothing = False Then
                                            .Item(.Rows.Count - 1, 1) = MyResult.FormattedValue
                                            .Item(.Rows.Count - 1, 2) = MyResult.Goal

                                            Dim MyIndex As Integer

                                            ' Status and trend images come from ImageList16KPI,
                                            ' whereas name-cell icons come from ImageList16Olap;
                                            ' -1 leaves the cell without an image.
                                            MyIndex = GetStatusIndex16(MyNewKPI, MyResult.Status)
                                            If Not MyIndex = -1 Then
                                                .SetCellImage(.Rows.Count - 1, 3, ImageList16KPI.Images(MyIndex))
                                            End If

                                            MyIndex = -1
                                            MyIndex = GetTrendIndex16(MyNewKPI, MyResult.Trend)
                                            If Not MyIndex = -1 Then
                                                .SetCellImage(.Rows.Count - 1, 4, ImageList16KPI.Images(MyIndex))
                                            End If
                                        End If
                                    Catch ex As Exception
                                        ' Nothing to do
                                    End Try
                                End If
                            End If
                        End If
                    Next
                End If

                '
                ' Executing size auto for each column
                '
                Dim I2 As Integer
                ' Sizing runs after every row is written, so widths fit the longest indented name
                ' and value.
                For I2 = 0 To (.Cols.Count - 1)
                    Call .AutoSizeCol(I2)
                Next

                .EndUpdate()
            End With
        Catch ex As Exception
            ' Nothing to do 
        Finally
        End Try
    End Sub
    ''' <summary>
    ''' Adds the children of MyItem beneath MyRow, depth first. Each child's ExtraSpace is its
    ''' parent's plus one KPI_SPACE, so a parent indented 5 spaces gives children 10 and
    ''' grandchildren 15. Grandchildren are added by recursion, with the child's new row as the
    ''' anchor.
    ''' </summary>
    Protected Sub AddKPIs(ByRef MyRow As Row, ByRef MyItem As KPI)
        Try
            If Not MyItem.ChildKPIs Is Nothing Then
                If MyItem.ChildKPIs.Count > 0 Then
                    Dim MyChildKPI As KPI
                    Dim MyParent As Row

                    For Each MyChildKPI In MyItem.ChildKPIs
                        MyChildKPI.ExtraSpace = MyItem.ExtraSpace & KPI_SPACE

                        MyParent = AddKPIParent(MyRow, MyChildKPI)

                        If Not MyChildKPI.ChildKPIs Is Nothing Then
                            If MyChildKPI.ChildKPIs.Count > 0 Then
                                AddKPIs(MyParent, MyChildKPI)
                            End If
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Nothing to do 
        End Try
    End Sub
    ''' <summary>
    ''' Returns MyIndex copies of KPI_SPACE: 0 gives an empty string, 1 one block and 3 fifteen
    ''' spaces. A negative value also gives an empty string because the loop body never runs.
    ''' </summary>
    Private Function GetSpace(ByRef MyIndex As Integer) As String
        Dim MyValue As Integer
        Dim MySpace As String = String.Empty

        If MyIndex = 0 Then
            Return MySpace
        End If
        If MyIndex = 1 Then
            Return KPI_SPACE
        End If

        For MyValue = 1 To MyIndex
            MySpace = MySpace & KPI_SPACE
        Next

        Return MySpace
    End Function
    ''' <summary>
    ''' Inserts each group directly below MyRow, indented by GetSpace(GroupLevelDepth - 1), so a
    ''' depth 1 group has no indent and a depth 2 group has five spaces. After the group row is in
    ''' place, its parentless KPIs and then its subgroups are added under that row recursively,
    ''' keeping the group's whole subtree contiguous below it.
    ''' </summary>
    Protected Sub AddKPIGroup(ByRef MyRow As Row, ByRef MyKPIGroups As KPIGroups)
        Try
            If Not MyKPIGroups Is Nothing Then
                If MyKPIGroups.Count > 0 Then
                    Dim MyGroup As KPIGroup
                    Dim MyKPI As KPI

                    For Each MyGroup In MyKPIGroups
                        Dim MyNewRow As Row

                        MyNewRow = GridQueryResults.AddItem(GetSpace(MyGroup.GroupLevelDepth - 1) & MyGroup.Name, MyRow.Index + 1)

                        ' Inserting the index of the Row
                        Dim MyKPISetter As New KPISetter(MyRow.Index + 1, MyGroup, GetSpace(MyGroup.GroupLevelDepth - 1), MyGroup.ObjectID)
                        Call mvarKPISetters.Insert(MyRow.Index + 1, MyKPISetter)

                        If Not (csKPIGroupStyle Is Nothing) Then MyNewRow.Style = csKPIGroupStyle

                        ' KPIs inserted here are pushed down by the subgroups added next, so
                        ' subgroups appear between the group row and its KPIs.
                        If MyGroup.Kpis.Count > 0 Then
                            For Each MyKPI In MyGroup.Kpis
                                If MyKPI.ParentKPI Is Nothing = True Then
                                    AddKPI(MyNewRow, MyKPI)
                                End If
                            Next
                        End If

                        If MyGroup.KpiSubGroups.Count > 0 Then
                            AddKPIGroup(MyNewRow, MyGroup.KpiSubGroups)
                        End If
                    Next
                End If
            End If
        Catch ex As Exception
            ' Nothing to do
        End Try
    End Sub
    ''' <summary>
    ''' Inserts one child KPI row under MyRow using the ExtraSpace the caller already set, and
    ''' records the new row index on the KPI. Unlike AddKPI, it neither recomputes the indent nor
    ''' recurses, leaving children to the two-argument AddKPIs. Returns Nothing for a Nothing KPI or
    ''' any failure.
    ''' </summary>
    Protected Function AddKPIParent(ByRef MyRow As Row, ByRef MyKPI As KPI) As Row
        Try
            If MyKPI Is Nothing = True Then Return Nothing

            Dim RowAdded As Row

            RowAdded = GridQueryResults.AddItem(MyKPI.ExtraSpace & MyKPI.DisplayName, MyRow.Index + 1)
            MyKPI.RowIndex = RowAdded.Index

            Dim MyKPISetter As New KPISetter(MyRow.Index + 1, MyKPI, MyKPI.ExtraSpace, MyKPI.ObjectID)
            Call mvarKPISetters.Insert(MyRow.Index + 1, MyKPISetter)

            If Not (csKPIStyle Is Nothing) Then RowAdded.Style = csKPIStyle

            Return RowAdded
        Catch ex As Exception
            ' Nothing to do
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Adds a top-level KPI of a group or of the ungrouped set, with the indent taken from the
    ''' KPI's own GroupLevelDepth, so depth 2 gives ten spaces while groups use their depth minus
    ''' one. The row and its list entry go at MyRow.Index + 1, and then the KPI's children are added
    ''' beneath the new row.
    ''' </summary>
    Protected Function AddKPI(ByRef MyRow As Row, ByRef MyKPI As KPI) As Row
        Try
            If MyKPI Is Nothing = True Then Return Nothing

            MyKPI.ExtraSpace = GetSpace(MyKPI.GroupLevelDepth)

            Dim RowAdded As Row

            RowAdded = GridQueryResults.AddItem(MyKPI.ExtraSpace & MyKPI.DisplayName, MyRow.Index + 1)
            MyKPI.RowIndex = RowAdded.Index

            Dim MyKPISetter As New KPISetter(MyRow.Index + 1, MyKPI, MyKPI.ExtraSpace, MyKPI.ObjectID)
            Call mvarKPISetters.Insert(MyRow.Index + 1, MyKPISetter)

            If Not (csKPIStyle Is Nothing) Then RowAdded.Style = csKPIStyle

            Call AddKPIs(RowAdded, MyKPI)

            Return RowAdded
        Catch ex As Exception
            ' Nothing to do
        End Try

        Return Nothing
    End Function
    ''' <summary>
    ''' Overridable point through which the class raises ProperyChanged, always with itself as
    ''' sender.
    ''' </summary>
    Protected Overridable Overloads Sub OnPropertyChanged(ByVal MyProperty As PropertyEnum, ByRef MyData As Object)
        RaiseEvent ProperyChanged(Me, MyProperty, MyData)
    End Sub

    Public Delegate Sub PropertyChangeHandler(ByRef MySender As ControlKPITableSource, ByVal MyProperty As PropertyEnum, ByRef MyData As Object)

    ''' <summary>
    ''' Within this class only ExecutingQuery, ExecutionCompleted and ErrorQuery are raised; the
    ''' values are explicit integers, so handlers that compare stored numbers rely on them staying
    ''' fixed.
    ''' </summary>
    Public Enum PropertyEnum As Integer
        KPIsAdded = 0
        AnalysisQuery = 1
        ExecutingQuery = 2
        PreparingGridInfo = 3
        DisplayingCellset = 4
        PreparingDataArray = 5
        PreparingGraphData = 6
        ErrorPreparingGraphData = 7
        ExecutionCompleted = 8
        ExecutionInCompleted = 9
        InternalQuery = 10
        ErrorQuery = 11
        DisplayModeChanged = 12
        ResultsModeChanging = 13
        ResultsModeChanged = 14
        Graph2DMeasureChanged = 15
        CreateNewDocument = 16
        HeaderClick = 17
        Properties = 18
        TableInfo = 19
        Graph2DInfo = 20
        StatusInfo = 21
        CellInfo = 22
        PageSetup = 23
        PrintPrint = 24
        ExportPDF = 25
        ExportExcel = 26
        SortStarted = 27
        SortCompleted = 28
    End Enum
End Class
End Namespace
