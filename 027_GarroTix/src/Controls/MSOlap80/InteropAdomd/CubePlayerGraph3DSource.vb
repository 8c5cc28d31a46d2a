' Fills a 3D chart, hosted inside a header control, with the values of one cube measure.
' PrepareGraph3D takes a two-dimensional array of that measure from a results table source and
' computes descriptive statistics over it. It then titles the X and Y axes from the row and column
' hierarchies that are not measure hierarchies, caps the Z axis at the data maximum and copies the
' array into the chart's grid data set. Recalculate runs through the base class and the
' ShowHeaders setter, and keeps the chart sized to the panel rectangle the base computes.
' ExecuteQuery only stores the source; nothing here reads it afterwards.
Imports GarroTix.Controls.MSOlap80.InteropAdomd.Server
Imports System.Windows.Forms.DockStyle
Imports GarroTix.Controls.ControlBase
Imports C1.Win.C1Chart3D
Namespace Controls.MSOlap80.InteropAdomd
Public Class CubePlayerGraph3DSource
    Inherits SuperHeaderControl

#Region "Constructor"
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call.
    End Sub
#End Region

#Region "Events"

#End Region

#Region "Overriden Procedures"
    ''' <summary>
    ''' Passes the stored mvarShowHeaders to the base rather than MyShowHeaders, so the argument has
    ''' no effect. The base call fills mvarPanelRect, and the chart is then moved and sized to
    ''' exactly that rectangle. If no chart exists yet, positioning is skipped.
    ''' </summary>
    Protected Overrides Sub Recalculate(Optional ByVal MyShowHeaders As Boolean = True)
        MyBase.Recalculate(mvarShowHeaders)

        If (ChartControl3D Is Nothing) Then
            Exit Sub
        End If

        Dim MyPoint As New Point(mvarPanelRect.Left, mvarPanelRect.Top)
        Dim MySize As New Size(mvarPanelRect.Width, mvarPanelRect.Height)
        ChartControl3D.Location = MyPoint
        ChartControl3D.Size = MySize
    End Sub
#End Region

#Region "Property Implementation"
    Public Overridable Shadows Property ShowHeaders() As Boolean
        Get
            ShowHeaders = mvarShowHeaders
        End Get

        Set(ByVal Value As Boolean)
            ' Setting the current value again returns early, so the layout is only recalculated on
            ' an actual change.
            If mvarShowHeaders = Value Then
                Exit Property
            End If

            mvarShowHeaders = Value
            Recalculate()
        End Set
    End Property

    ''' <summary>
    ''' ShowMenu and ShowToolTip only store their flags, and Shadows hides the base members of the
    ''' same name.
    ''' </summary>
    Public Overridable Shadows Property ShowMenu() As Boolean
        Get
            ShowMenu = mvarShowMenu
        End Get

        Set(ByVal Value As Boolean)
            mvarShowMenu = Value
        End Set
    End Property

    Public Overridable Shadows Property ShowToolTip() As Boolean
        Get
            ShowToolTip = mvarShowTooltip
        End Get

        Set(ByVal Value As Boolean)
            mvarShowTooltip = Value
        End Set
    End Property

    ''' <summary>
    ''' Has no backing field: the caption is read from and written to the SHTitle label text.
    ''' </summary>
    Public Overridable Property Caption() As String
        Get
            Return SHTitle.Text
        End Get

        Set(ByVal Value As String)
            SHTitle.Text = Value
        End Set
    End Property

    ReadOnly Property Chart3D() As C1Chart3D
        Get
            Return ChartControl3D
        End Get
    End Property

    ''' <summary>
    ''' Stays Nothing until a PrepareGraph3D call gets non-empty data, and is replaced on each such
    ''' call.
    ''' </summary>
    ReadOnly Property DescriptiveStatistics() As GarroTix.Math.Statistics.DescriptiveStatistics
        Get
            Return mvarDescriptiveStatistics
        End Get
    End Property
#End Region

#Region "Public Procedures Implementation"
    ''' <summary>
    ''' A Nothing source is ignored and the previous one is kept.
    ''' </summary>
    Public Sub ExecuteQuery(ByRef MyQueryTableSource As CubePlayerResultsTableSource)
        If MyQueryTableSource Is Nothing Then
            Exit Sub
        End If

        QueryTableSource = MyQueryTableSource
    End Sub

    ''' <summary>
    ''' Drops the grid data set and ignores any exception raised while doing so.
    ''' </summary>
    Private Sub ClearGraph()
        Try
            With ChartControl3D
                .ChartGroups.Group0.ChartData.Set = Nothing
            End With
        Catch ex As Exception

        End Try
    End Sub

    Public Sub PrepareGraph3D(ByRef MyCubePlayerResultsTableSource As CubePlayerResultsTableSource, ByRef MyQueryMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure)
        ' Any exception turns redrawing back on and is passed to the caller; a failure part way
        ' through can leave the chart half updated.
        Try
            Dim MyQueryTableResult As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
            MyQueryTableResult = MyCubePlayerResultsTableSource.QueryTableResult

            Dim Data As Array
            ' The result is used as a two-dimensional array: dimension 0 becomes the chart's
            ' columns and dimension 1 its rows.
            Data = MyQueryTableResult.GetMeasureData(MyQueryMeasure, MyCubePlayerResultsTableSource.GridQueryControl)

            ' For a Nothing or empty result the method returns before touching the chart, so the
            ' previous chart and statistics stay in place.
            If Data Is Nothing Then
                Exit Sub
            End If

            If Data.Length <= 0 Then
                Exit Sub
            End If

            Dim DS As GarroTix.Math.Statistics.DescriptiveStatistics
            DS = New GarroTix.Math.Statistics.DescriptiveStatistics
            DS.SetData(Data)
            mvarDescriptiveStatistics = DS

            With ChartControl3D
                ' Redrawing is suspended during the many property changes, so the chart redraws
                ' once when Repaint is turned back on after the data is loaded.
                .Repaint = False

                .ChartArea.AxisX.Visible = True
                .ChartArea.AxisY.Visible = True

                .ChartArea.AxisX.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                .ChartArea.AxisY.AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels

                'below make them look nice
                .ChartArea.AxisY.AnnoRotated = True

                Dim AxisXCaption, AxisYCaption As String
                AxisXCaption = ""
                AxisYCaption = ""

                Dim i, j As Integer

                ' Joins the captions with "|" and skips measure hierarchies. For example, row
                ' hierarchies Year, a measure hierarchy and Region give the X title "Year|Region".
                ' With no row hierarchies the title is empty.
                If (MyQueryTableResult.CPRowQueryHierarchies IsNot Nothing) AndAlso (MyQueryTableResult.CPRowQueryHierarchies.Count > 0) Then
                    For i = 0 To MyQueryTableResult.CPRowQueryHierarchies.Count - 1
                        If Not MyQueryTableResult.CPRowQueryHierarchies(i).IsMeasureHierarchy Then
                            If Not AxisXCaption = "" Then
                                AxisXCaption = AxisXCaption & "|"
                            End If

                            AxisXCaption = AxisXCaption & MyQueryTableResult.CPRowQueryHierarchies(i).Caption
                        End If
                    Next
                End If

                If (MyQueryTableResult.CPColumnQueryHierarchies IsNot Nothing) AndAlso (MyQueryTableResult.CPColumnQueryHierarchies.Count > 0) Then
                    For i = 0 To MyQueryTableResult.CPColumnQueryHierarchies.Count - 1
                        If Not MyQueryTableResult.CPColumnQueryHierarchies(i).IsMeasureHierarchy Then
                            If Not AxisYCaption = "" Then
                                AxisYCaption = AxisYCaption & "|"
                            End If

                            AxisYCaption = AxisYCaption & MyQueryTableResult.CPColumnQueryHierarchies(i).Caption
                        End If
                    Next
                End If

                .ChartArea.AxisX.Title = AxisXCaption
                .ChartArea.AxisY.Title = AxisYCaption

                With .ChartArea.AxisZ
                    .AnnoMethod = C1.Win.C1Chart3D.AnnotationMethodEnum.ValueLabels
                    .Title = MyQueryMeasure.MeasureCaption
                    ' Only the Z maximum is set from the statistics, and the minimum is left as
                    ' the chart has it.
                    .Max = DescriptiveStatistics.Max
                End With

                With .Header
                    .Text = "ABC : " & MyQueryMeasure.MeasureCaption
                End With

                With .ChartGroups.Group0
                    .Elevation.MeshTopColor = System.Drawing.Color.Gainsboro
                    .Elevation.IsShaded = True
                    .Elevation.IsMeshed = True
                    .Elevation.Transparency = 200
                End With

                With .ChartGroups.Group0.Bar
                    .Colors.Clear()
                    .RowFormat = BarFormatEnum.Single
                    .ColumnFormat = BarFormatEnum.Single
                End With

                Dim cpds3DGrid As Chart3DDataSetGrid
                ' The data set is treated as a grid. If it is some other type, the assignment
                ' throws and control goes to the catch block.
                cpds3DGrid = .ChartGroups.Group0.ChartData.Set

                With cpds3DGrid
                    ' Each count is the span of a bound plus one. For example, Data(1 To 3, 1 To
                    ' 4) gives RowCount 4 and ColumnCount 3.
                    .RowCount = (Data.GetUpperBound(1) - Data.GetLowerBound(1)) + 1
                    .ColumnCount = (Data.GetUpperBound(0) - Data.GetLowerBound(0)) + 1

                    .RowOrigin = 0
                    .ColumnOrigin = 0

                    .RowDelta = 1
                    .ColumnDelta = 1
                End With

                For i = Data.GetLowerBound(0) To Data.GetUpperBound(0)
                    For j = Data.GetLowerBound(1) To Data.GetUpperBound(1)
                        ' Subtracts one from each array index, so Data(1,1) lands in grid cell
                        ' (0,0) and Data(3,4) in (2,3). The grid is indexed by dimension 0 first,
                        ' which counts as columns.
                        cpds3DGrid(i - 1, j - 1) = Data.GetValue(i, j)
                    Next
                Next

                .Repaint = True
            End With

        Catch ex As Exception
            ' Turns redrawing back on before the bare Throw rethrows the exception to the caller
            ' with its original stack.
            If ChartControl3D IsNot Nothing Then
                ChartControl3D.Repaint = True
            End If
            Throw
        End Try
    End Sub
#End Region

#Region "Variables Declaration"

    'Property Variables:
    Protected mvarShowHeaders As Boolean
    ''' <summary>
    ''' Stored for the shadowing properties; only mvarShowHeaders is read by code in this class.
    ''' </summary>
    Protected mvarShowTooltip As Boolean
    Protected mvarShowMenu As Boolean
    ''' <summary>
    ''' Holds the statistics of the last data loaded into the chart, and is exposed read-only
    ''' through DescriptiveStatistics.
    ''' </summary>
    Protected mvarDescriptiveStatistics As GarroTix.Math.Statistics.DescriptiveStatistics

    'Local Variables
    Private QueryTableSource As CubePlayerResultsTableSource

#End Region

End Class
End Namespace
