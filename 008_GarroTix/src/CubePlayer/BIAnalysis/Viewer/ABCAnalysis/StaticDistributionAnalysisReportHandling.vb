' Wraps one cell of a source grid for a static distribution (ABC) analysis. It keeps the cell's
' grid position, its owning range and the raw cell object, which is either a QueryStaticReportCell
' or a QueryTableCell. Value and Caption check the exact runtime type of that object to get a
' number and a pipe-joined member caption. PercentInSeries divides Value by the range's Sum, so
' every percentage depends on that range. StaticDistributionCells is a plain list for gathering
' these cells.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis

    Public Class StaticDistributionCell

        Private mvarRange As StaticDistributionRange
        Private mvarRow As Integer
        Private mvarColumn As Integer
        Private mvarSourceGrid As C1.Win.C1FlexGrid.C1FlexGrid
        Private mvarCellValue As Object

        ''' <summary>
        ''' Only copies references into fields and never reassigns the ByRef parameters. Caption
        ''' later uses Row and Column as indexes into SourceGrid, so they must be valid grid
        ''' coordinates.
        ''' </summary>
        Public Sub New(ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyRange As StaticDistributionRange, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
            mvarSourceGrid = MySourceGrid
            mvarRange = MyRange
            mvarRow = MyRow
            mvarColumn = MyColumn
            mvarCellValue = MyCellValue
        End Sub

        Public ReadOnly Property CellValue() As Object
            Get
                Return mvarCellValue
            End Get
        End Property

        Public ReadOnly Property SourceGrid() As C1.Win.C1FlexGrid.C1FlexGrid
            Get
                Return mvarSourceGrid
            End Get
        End Property

        ''' <summary>
        ''' Returns 0 in several cases: the raw object is Nothing, the wrapped cell reports null, or
        ''' the type is neither of the two handled ones. The type checks use exact equality, so a
        ''' subclass also gives 0.
        ''' </summary>
        Public ReadOnly Property Value() As Double
            Get
                Dim R As Double = 0
                If CellValue Is Nothing Then
                    Return R
                Else
                    ' Select Case True runs only the first case whose test is True.
                    Select Case True
                        Case CellValue.GetType Is GetType(QueryStaticReportCell)
                            Dim T As QueryStaticReportCell = CellValue
                            If Not T Is Nothing Then
                                If Not T.CellIsNull Then
                                    R = T.CellValue
                                End If
                            End If
                        Case CellValue.GetType Is GetType(QueryTableCell)
                            Dim T As QueryTableCell = CellValue
                            If Not T Is Nothing Then
                                If Not T.ValueOriginal Is Nothing Then
                                    ' ValueOriginal is converted to Double implicitly, so a value
                                    ' that cannot be converted throws here.
                                    R = T.ValueOriginal
                                End If
                            End If
                    End Select
                    Return R
                End If
            End Get
        End Property

        Public ReadOnly Property PercentInSeries() As Double
            Get
                ' Guards against dividing by zero. For example, a Value of 25 in a range whose Sum
                ' is 200 gives 0.125.
                If StaticRange.Sum <> 0 AndAlso Value <> 0 Then
                    Return Value / StaticRange.Sum
                Else
                    Return 0
                End If
            End Get
        End Property

        Public ReadOnly Property FormmatedPercentInSeries() As String
            Get
                ' Scales the fraction to a percentage with two decimals, a leading zero, no
                ' parentheses for negatives and digit grouping. For example, 0.125 becomes
                ' "12.50%".
                Return FormatNumber(PercentInSeries * 100, 2, TriState.True, TriState.False, TriState.True) & "%"
            End Get
        End Property

        Public ReadOnly Property Caption() As String
            Get
                Dim R As String = ""
                If CellValue Is Nothing Then
                    Return R
                Else
                    Select Case True
                        Case CellValue.GetType Is GetType(QueryStaticReportCell)
                            'Récupération de la caption de la cellule
                            With SourceGrid
                                ' For report cells, the caption is read from the grid headers.
                                ' Fixed rows in the cell's column give the column members first,
                                ' and fixed columns in the cell's row give the row members after
                                ' them. Two such members, A and B, produce "A|B".
                                If .Rows.Fixed > 0 Then
                                    For i As Integer = 0 To .Rows.Fixed - 1
                                        If Not .GetUserData(i, Column) Is Nothing AndAlso .GetUserData(i, Column).GetType Is GetType(QueryStaticReportMember) Then
                                            Dim T As QueryStaticReportMember = .GetUserData(i, Column)
                                            ' Skips members of the measures level, so the caption
                                            ' names only dimension members.
                                            If T.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                                If R <> "" Then R &= "|"
                                                R &= T.MemberCaption
                                            End If
                                        End If
                                    Next
                                End If
                                If .Cols.Fixed > 0 Then
                                    For i As Integer = 0 To .Cols.Fixed - 1
                                        If Not .GetUserData(Row, i) Is Nothing AndAlso .GetUserData(Row, i).GetType Is GetType(QueryStaticReportMember) Then
                                            Dim T As QueryStaticReportMember = .GetUserData(Row, i)
                                            If T.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                                If R <> "" Then R &= "|"
                                                R &= T.MemberCaption
                                            End If
                                        End If
                                    Next
                                End If
                            End With
                        Case CellValue.GetType Is GetType(QueryTableCell)
                            Dim T As QueryTableCell = CellValue
                            ' For table cells, the caption comes from the parsed member list. It
                            ' is empty unless that list is exactly a QueryTableParserMembers.
                            If T.CellMembers Is Nothing Then
                                Return R
                            ElseIf T.CellMembers.GetType IsNot GetType(QueryTableParserMembers) Then
                                Return R
                            End If
                            Dim U As QueryTableParserMembers = T.CellMembers
                            If U IsNot Nothing AndAlso U.Count > 0 Then
                                For Each T2 As QueryTableParserMember In U
                                    ' The test uses LevelName, not the LevelUniqueName used for
                                    ' report cells, but compares it with the same measures-level
                                    ' name.
                                    If T2.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If R <> "" Then R &= "|"
                                        R &= T2.Caption
                                    End If
                                Next
                            End If
                    End Select
                    Return R
                End If
            End Get
        End Property

        Public ReadOnly Property StaticRange() As StaticDistributionRange
            Get
                Return mvarRange
            End Get
        End Property

        Public ReadOnly Property Row() As Integer
            Get
                Return mvarRow
            End Get
        End Property

        Public ReadOnly Property Column() As Integer
            Get
                Return mvarColumn
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Adds no members of its own; it is a typed List of cells.
    ''' </summary>
    Public Class StaticDistributionCells
        Inherits List(Of StaticDistributionCell)

    End Class

End Namespace
