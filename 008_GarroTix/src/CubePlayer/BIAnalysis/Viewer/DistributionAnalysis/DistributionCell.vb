' Wraps one grid cell that fell into a distribution band. It keeps the grid, the cell's grid row
' and column, the owning band and the raw cell object, which is either an ADOMD Cell or a
' QueryTableCell. Value turns that raw object into a Double, and the percentage properties divide
' it either by a sum the caller passes in or by the owning band's Sum. Caption rebuilds the cell's
' member path: for ADOMD cells it reads header members from the grid's fixed rows and columns, and
' for a QueryTableCell it reads the cell's own member list. Cells built by
' DistributionRange.AddRangeCell point back at the band that holds them.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports C1.Win.C1FlexGrid

Namespace CubePlayer.BIAnalysis.Viewer.DistributionAnalysis
    Public Class DistributionCell
        Private mvarRange As Viewer.DistributionAnalysis.DistributionRange
        Private mvarRow As Integer
        Private mvarColumn As Integer
        Private mvarSourceGrid As C1FlexGrid
        ''' <summary>
        ''' Raw cell object as found in the grid; its exact runtime type decides how Value and
        ''' Caption read it.
        ''' </summary>
        Private mvarCellValue As Object

        Public Sub New(ByRef MySourceGrid As C1FlexGrid, ByRef MyRange As Viewer.DistributionAnalysis.DistributionRange, _
                       ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            Me.mvarSourceGrid = MySourceGrid
            Me.mvarRange = MyRange
            Me.mvarRow = MyRow
            Me.mvarColumn = MyColumn
            Me.mvarCellValue = MyCellValue
        End Sub

        ReadOnly Property CellValue As Object
            Get
                Return Me.mvarCellValue
            End Get
        End Property
        ReadOnly Property SourceGrid As C1FlexGrid
            Get
                Return Me.mvarSourceGrid
            End Get
        End Property
        ''' <summary>
        ''' Gives 0 for a missing object, for any type other than the two handled here, and for an
        ''' empty underlying value; otherwise the value goes through CDbl. Types are matched exactly
        ''' with GetType Is, so a subclass of either type also gives 0.
        ''' </summary>
        ReadOnly Property Value As Double
            Get
                Dim MyValue As Double = 0
                If Me.CellValue Is Nothing Then Return MyValue
                Dim MyAdomdCell As Microsoft.AnalysisServices.AdomdClient.Cell
                Dim MyQueryCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                Select Case True
                    Case Me.CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                        MyAdomdCell = CType(Me.CellValue, Microsoft.AnalysisServices.AdomdClient.Cell)
                        If Not MyAdomdCell Is Nothing AndAlso Not MyAdomdCell.Value Is Nothing Then
                            MyValue = CDbl(MyAdomdCell.Value)
                        End If

                    Case Me.CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        MyQueryCell = CType(Me.CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        If Not MyQueryCell Is Nothing AndAlso Not MyQueryCell.ValueOriginal Is Nothing Then
                            MyValue = CDbl(MyQueryCell.ValueOriginal)
                        End If
                End Select

                Return MyValue
            End Get
        End Property
        ''' <summary>
        ''' Share of MySum taken by this cell's Value, as a fraction; a zero sum or a zero value
        ''' returns 0 instead of dividing. Example: Value 25 with MySum 200 gives 0.125.
        ''' </summary>
        Default ReadOnly Property Percentage(MySum As Double) As Double
            Get
                If MySum <> 0 AndAlso Me.Value <> 0 Then
                    Return Me.Value / MySum
                End If
                Return 0
            End Get
        End Property
        ''' <summary>
        ''' Percentage times 100, with two decimals, a leading zero, digit grouping and no
        ''' parentheses for negatives, followed by a percent sign: 0.125 becomes 12.50%.
        ''' </summary>
        ReadOnly Property FormattedPercentage(MySum As Double) As String
            Get
                Return FormatNumber(Me.Percentage(MySum) * 100, 2, TriState.True, TriState.False, TriState.True) & _
                       "%"
            End Get
        End Property
        ''' <summary>
        ''' Share of the owning band's Sum, i.e. of all cell values recorded in the same band.
        ''' Example: a band holding cells 10, 30 and 60 sums to 100, so the cell with 30 gives 0.3
        ''' and FormmatedPercentInSeries gives 30.00%. Range.Sum walks every cell of the band on
        ''' each call.
        ''' </summary>
        ReadOnly Property PercentInSeries As Double
            Get
                If Me.Range.Sum <> 0 AndAlso Me.Value <> 0 Then
                    Return Me.Value / Me.Range.Sum
                End If

                Return 0
            End Get
        End Property

        ReadOnly Property FormmatedPercentInSeries As String
            Get
                Return FormatNumber(Me.PercentInSeries * 100, 2, TriState.True, TriState.False, TriState.True) & _
                       "%"
            End Get
        End Property

        ''' <summary>
        ''' Two decimals with digit grouping; under a comma-grouping culture 1234.5 becomes
        ''' 1,234.50.
        ''' </summary>
        ReadOnly Property FormattedValue As String
            Get
                Return FormatNumber(Me.Value, 2, TriState.True, TriState.False, TriState.True)
            End Get
        End Property
        ''' <summary>
        ''' Joins, with a pipe between them, the captions of the members that locate this cell.
        ''' Members whose LevelName equals the measures level string are left out. An empty string
        ''' comes back when nothing is found.
        ''' </summary>
        ReadOnly Property Caption As String
            Get
                Dim MyCaption As String = ""
                If Me.CellValue Is Nothing Then Return MyCaption

                Dim MyAdomdCell As Microsoft.AnalysisServices.AdomdClient.Cell
                Dim MyQueryCell As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell
                Dim MyGarroTixColumn As C1.Win.C1FlexGrid.C1FlexGrid
                Dim MyCellMembers As QueryTableParserMembers
                Dim MyMember As QueryTableParserMember
                Dim MyAdomdMember As Microsoft.AnalysisServices.AdomdClient.Member

                Select Case True
                    ' An ADOMD cell carries no members here, so they are read from the grid's
                    ' UserData. The fixed header rows above this column are read first, then the
                    ' fixed header columns left of this row. Example: a column header member Q1
                    ' and a row header member North give Q1|North.
                    Case Me.CellValue.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell)
                        MyGarroTixColumn = Me.SourceGrid
                        If MyGarroTixColumn.Rows.Fixed > 0 Then
                            For MyRowIndex As Integer = 0 To MyGarroTixColumn.Rows.Fixed - 1
                                ' Only UserData whose exact type is an ADOMD Member counts; any
                                ' other header data is skipped.
                                If Not MyGarroTixColumn.GetUserData(MyRowIndex, Me.Column) Is Nothing AndAlso MyGarroTixColumn.GetUserData(MyRowIndex, Me.Column).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    MyAdomdMember = MyGarroTixColumn.GetUserData(MyRowIndex, Me.Column)
                                    If MyAdomdMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If MyCaption <> "" Then MyCaption &= "|"
                                        MyCaption &= MyAdomdMember.Caption
                                    End If
                                End If
                            Next
                        End If
                        If MyGarroTixColumn.Cols.Fixed > 0 Then
                            For MyColIndex As Integer = 0 To MyGarroTixColumn.Cols.Fixed - 1
                                If Not MyGarroTixColumn.GetUserData(Me.Row, MyColIndex) Is Nothing AndAlso MyGarroTixColumn.GetUserData(Me.Row, MyColIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                    MyAdomdMember = MyGarroTixColumn.GetUserData(Me.Row, MyColIndex)
                                    If MyAdomdMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If MyCaption <> "" Then MyCaption &= "|"
                                        MyCaption &= MyAdomdMember.Caption
                                    End If
                                End If
                            Next

                        End If
                        MyGarroTixColumn = Nothing

                    ' A QueryTableCell holds its members directly; when CellMembers is missing or
                    ' is not exactly a QueryTableParserMembers list, the empty caption is
                    ' returned.
                    Case Me.CellValue.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        MyQueryCell = CType(Me.CellValue, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell)
                        If MyQueryCell.CellMembers Is Nothing Then Return MyCaption
                        If Not MyQueryCell.CellMembers.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers) Then Return MyCaption
                        MyCellMembers = CType(MyQueryCell.CellMembers, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers)
                        If Not MyCellMembers Is Nothing AndAlso MyCellMembers.Count > 0 Then
                            For Each MyMember In MyCellMembers
                                If MyMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                    If MyCaption <> "" Then MyCaption &= "|"
                                    MyCaption &= MyMember.Caption
                                End If
                            Next
                        End If
                End Select
                Return MyCaption
            End Get
        End Property
        ReadOnly Property Range As Viewer.DistributionAnalysis.DistributionRange
            Get
                Return Me.mvarRange
            End Get
        End Property
        ''' <summary>
        ''' Grid coordinates of the cell in SourceGrid; Caption uses them to find the cell's
        ''' headers, and DistributionCells matches on them.
        ''' </summary>
        ReadOnly Property Row As Integer
            Get
                Return Me.mvarRow
            End Get
        End Property
        ReadOnly Property Column As Integer
            Get
                Return Me.mvarColumn
            End Get
        End Property
    End Class
End Namespace
