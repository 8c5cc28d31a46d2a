' Wraps one value cell of a C1FlexGrid view for ABC analysis, keeping its grid position, the raw
' cell object it came from and the measure it belongs to. Value pulls a Double out of one of three
' cell kinds (Cell, QueryTableCell, QueryStaticReportCell), and Percentage divides that by the
' measure's ParentSum; the formatted properties build display strings from those two. Caption
' joins, with "|", the captions of the non-measure members that head the cell, read either from
' the grid's fixed rows and columns or from the cell's own member list. The three segment types
' start as Unknown and are only changed through their setters.
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace CubePlayer.BIAnalysis.Viewer.ABCAnalysis
''' <summary>
''' ABC analysis cell class
''' </summary>
Public Class StaticABCAnalysisCell

    Implements IComparable(Of Double)


    ''' <summary>
    ''' Grid row and column of the cell; Caption uses them to read header user data from the fixed
    ''' rows in this column and the fixed columns in this row.
    ''' </summary>
    Private mvarRow As Integer

    Private mvarColumn As Integer

    ''' <summary>
    ''' Grid the cell lives in; Caption reads header members from it, and the constructor turns on
    ''' filtering on it.
    ''' </summary>
    Private mvarSourceGrid As C1.Win.C1FlexGrid.C1FlexGrid

    ''' <summary>
    ''' Raw cell object; its exact runtime type decides which branch Value and Caption take, and any
    ''' other type gives 0 and "".
    ''' </summary>
    Private mvarCellValue As Object


    ''' <summary>
    ''' The three segment types are independent fields, each reset to Unknown by the constructor and
    ''' otherwise only written through their property setters.
    ''' </summary>
    Private mvarSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum

    Private mvarExpectedSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum

    Private mvarFoundSegmentType As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum


    Private mvarABCAnalysisMeasure As StaticABCAnalysisMeasure


    ''' <summary>
    ''' Measure of the cell
    ''' </summary>
    Public ReadOnly Property StaticABCAnalysisMeasure() As StaticABCAnalysisMeasure
        Get
            Return mvarABCAnalysisMeasure
        End Get
    End Property


    ''' <summary>
    ''' Returns a fraction, not a percent: Value 25 with ParentSum 200 gives 0.125. It is 0 with no
    ''' measure or a zero ParentSum, so no division by zero can happen.
    ''' </summary>
    Public ReadOnly Property Percentage() As Double

        Get
            If StaticABCAnalysisMeasure Is Nothing Then
                Return 0

            End If

            If StaticABCAnalysisMeasure.ParentSum = 0 Then
                Return 0

            End If

            ' Repeats the two guards above and also short-cuts a zero Value to 0.
            If StaticABCAnalysisMeasure IsNot Nothing AndAlso _
                StaticABCAnalysisMeasure.ParentSum <> 0 AndAlso _
                Me.Value <> 0 Then

                Return Me.Value / StaticABCAnalysisMeasure.ParentSum

            Else
                Return 0

            End If


        End Get

    End Property

    Public ReadOnly Property FormattedPercentage() As String

        Get
            ' Scales the fraction to a percent with two decimals, digit grouping and a minus sign
            ' for negatives: 0.125 becomes "12.50%".
            Return FormatNumber(Percentage * 100, 2, TriState.True, TriState.False, TriState.True) & "%"

        End Get

    End Property

    Public ReadOnly Property FormattedValue() As String

        Get
            ' Same number format as FormattedPercentage but without scaling or a percent sign, so
            ' 1234.5 shows as "1,234.50" under a culture that groups with commas.
            Return FormatNumber(Me.Value, 2, TriState.True, TriState.False, TriState.True)

        End Get

    End Property

    Public Property SegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarSegmentType

        End Get
        Set(ByVal Value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarSegmentType = Value

        End Set

    End Property

    Public Property ExpectedSegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarExpectedSegmentType

        End Get
        Set(ByVal Value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarExpectedSegmentType = Value

        End Set

    End Property

    Public Property FoundSegmentType() As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum
        Get
            Return mvarFoundSegmentType

        End Get
        Set(ByVal Value As GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum)
            mvarFoundSegmentType = Value

        End Set

    End Property

    ''' <summary>
    ''' Exposes the source cell value
    ''' </summary>
    Public ReadOnly Property CellValue() As Object
        Get
            Return mvarCellValue

        End Get

    End Property

    ''' <summary>
    ''' Source grid for this cell
    ''' </summary>
    Public ReadOnly Property SourceGrid() As C1.Win.C1FlexGrid.C1FlexGrid
        Get
            Return mvarSourceGrid

        End Get

    End Property


    ''' <summary>
    ''' Exposes the cell value
    ''' </summary>
    Public ReadOnly Property Value() As Double
        Get
            ' Starts at 0, so a missing cell, a null inner value or an unsupported cell type all
            ' report 0.
            Dim MyCellValue As Double = 0

            If CellValue Is Nothing Then
                Return MyCellValue

            Else
                ' Select Case True runs the first Case whose test is True. The GetType Is tests
                ' match exact types only, so a subclass of any of these types falls through and
                ' yields 0.
                Select Case True

                    Case CellValue.GetType Is GetType(Cell)
                        Dim oCell As Cell = DirectCast(CellValue, Cell)
                        If oCell IsNot Nothing AndAlso oCell.Value IsNot Nothing Then
                            ' Converts the stored Object to Double with VB conversion rules; a
                            ' value that cannot convert throws instead of giving 0.
                            MyCellValue = CType(oCell.Value, Double)

                        End If

                        Exit Select

                    Case CellValue.GetType Is GetType(QueryTableCell)
                        Dim oCell As QueryTableCell = DirectCast(CellValue, QueryTableCell)
                        If oCell IsNot Nothing AndAlso oCell.ValueOriginal IsNot Nothing Then
                            MyCellValue = CType(oCell.ValueOriginal, Double)

                        End If

                        Exit Select

                    Case CellValue.GetType Is GetType(QueryStaticReportCell)
                        Dim oCell As QueryStaticReportCell = DirectCast(CellValue, QueryStaticReportCell)
                        ' A cell flagged CellIsNull keeps the 0 default rather than reading
                        ' CellValue.
                        If oCell IsNot Nothing AndAlso oCell.CellIsNull = False Then
                            MyCellValue = oCell.CellValue

                        End If

                        Exit Select

                End Select

                Return MyCellValue

            End If

        End Get

    End Property

    ''' <summary>
    ''' Builds a "|"-separated label from the members that head this cell, leaving out members on
    ''' the measures level so only dimension members appear. With column header "Bikes" and row
    ''' header "North" the result is "Bikes|North"; with no usable members it is "".
    ''' </summary>
    Public ReadOnly Property Caption() As String
        Get
            Dim Result As String = ""

            If CellValue Is Nothing Then
                Return Result

            Else
                Select Case True

                    ' For a Cell, the members are not on the cell itself but in the grid's user
                    ' data: first the fixed rows in this cell's column, then the fixed columns in
                    ' this cell's row, in index order.
                    Case CellValue.GetType Is GetType(Cell)
                        Dim oGrid As C1.Win.C1FlexGrid.C1FlexGrid = Me.SourceGrid


                        'Set row member caption with the row captions
                        If oGrid.Rows.Fixed > 0 Then
                            For i As Integer = 0 To oGrid.Rows.Fixed - 1
                                ' Only user data that is exactly a Member counts; empty header
                                ' slots and other objects are skipped.
                                If oGrid.GetUserData(i, Me.Column) IsNot Nothing AndAlso _
                                    oGrid.GetUserData(i, Me.Column).GetType Is GetType(Member) Then

                                    Dim oMember As Member = _
                                        CType(oGrid.GetUserData(i, Me.Column), Member)

                                    ' Measure members are matched by this exact level name; any
                                    ' other spelling would let the measure caption into the label.
                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If Result <> "" Then
                                            ' The separator is added only once something is
                                            ' already in Result, so the label never starts with
                                            ' "|".
                                            Result += "|"

                                        End If

                                        Result += oMember.Caption

                                    End If

                                End If

                            Next

                        End If


                        'Set column member caption with the column captions
                        If oGrid.Cols.Fixed > 0 Then
                            For i As Integer = 0 To oGrid.Cols.Fixed - 1
                                If oGrid.GetUserData(Me.Row, i) IsNot Nothing AndAlso _
                                    oGrid.GetUserData(Me.Row, i).GetType Is GetType(Member) Then

                                    Dim oMember As Member = _
                                        CType(oGrid.GetUserData(Me.Row, i), Member)

                                    If oMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                        If Result <> "" Then
                                            Result += "|"

                                        End If

                                        Result += oMember.Caption

                                    End If

                                End If

                            Next

                        End If

                        oGrid = Nothing


                    ' A QueryTableCell carries its own members, so the grid is not consulted; the
                    ' label is "" when that collection is missing or not exactly a
                    ' QueryTableParserMembers.
                    Case CellValue.GetType Is GetType(QueryTableCell)

                        Dim oCell As QueryTableCell = DirectCast(CellValue, QueryTableCell)

                        'Check for cell members collection
                        If oCell.CellMembers Is Nothing Then
                            Return Result

                        End If

                        'Check for cell members collection type
                        If oCell.CellMembers.GetType IsNot GetType(QueryTableParserMembers) Then
                            Return Result

                        End If


                        Dim oCellMembers As QueryTableParserMembers = _
                            DirectCast(oCell.CellMembers, QueryTableParserMembers)

                        'Set member caption
                        If oCellMembers IsNot Nothing AndAlso _
                            oCellMembers.Count > 0 Then

                            ' Captions are appended in the collection's own order.
                            For Each oCellMember As QueryTableParserMember In oCellMembers
                                If oCellMember.LevelName <> "[Measures].[MeasuresLevel]" Then
                                    If Result <> "" Then
                                        Result += "|"

                                    End If

                                    Result += oCellMember.Caption

                                End If

                            Next

                        End If


                    ' Same two-pass walk over the grid headers as the Cell branch, but it looks
                    ' for QueryStaticReportMember and reads LevelUniqueName and MemberCaption
                    ' instead.
                    Case CellValue.GetType Is GetType(QueryStaticReportCell)
                        Dim oGrid As C1.Win.C1FlexGrid.C1FlexGrid = Me.SourceGrid


                        'Set row member caption with the row captions
                        If oGrid.Rows.Fixed > 0 Then
                            For i As Integer = 0 To oGrid.Rows.Fixed - 1
                                If oGrid.GetUserData(i, Me.Column) IsNot Nothing AndAlso _
                                    oGrid.GetUserData(i, Me.Column).GetType Is GetType(QueryStaticReportMember) Then

                                    Dim oMember As QueryStaticReportMember = _
                                        CType(oGrid.GetUserData(i, Me.Column), QueryStaticReportMember)

                                    If oMember.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                        If Result <> "" Then
                                            Result += "|"

                                        End If

                                        ' This branch appends the member caption.
                                        Result += oMember.MemberCaption

                                    End If

                                End If

                            Next

                        End If


                        'Set column member caption with the column captions
                        If oGrid.Cols.Fixed > 0 Then
                            For i As Integer = 0 To oGrid.Cols.Fixed - 1
                                If oGrid.GetUserData(Me.Row, i) IsNot Nothing AndAlso _
                                    oGrid.GetUserData(Me.Row, i).GetType Is GetType(QueryStaticReportMember) Then

                                    Dim oMember As QueryStaticReportMember = _
                                        CType(oGrid.GetUserData(Me.Row, i), QueryStaticReportMember)

                                    If oMember.LevelUniqueName <> "[Measures].[MeasuresLevel]" Then
                                        If Result <> "" Then
                                            Result += "|"

                                        End If

                                        Result += oMember.MemberCaption

                                    End If

                                End If

                            Next

                        End If

                        oGrid = Nothing

                End Select

                ' Unsupported cell types fall through the Select and return "".
                Return Result

            End If

        End Get

    End Property


    ''' <summary>
    ''' Row index of this cell
    ''' </summary>
    Public ReadOnly Property Row() As Integer
        Get
            Return mvarRow

        End Get

    End Property

    ''' <summary>
    ''' Column index of this cell
    ''' </summary>
    Public ReadOnly Property Column() As Integer
        Get
            Return mvarColumn

        End Get

    End Property


    ''' <summary>
    ''' Constructor
    ''' </summary>
    Public Sub New(ByRef MyABCAnalysisMeasure As StaticABCAnalysisMeasure, ByRef MySourceGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer, ByRef MyCellValue As Object)
        mvarABCAnalysisMeasure = MyABCAnalysisMeasure
        mvarSourceGrid = MySourceGrid
        ' Constructing a cell switches filtering on for the whole source grid, which every other
        ' user of that grid sees.
        mvarSourceGrid.AllowFiltering = True
        mvarRow = MyRow
        mvarColumn = MyColumn
        mvarCellValue = MyCellValue
        ' All three segment types start as Unknown until something outside assigns them.
        mvarSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.Unknown
        mvarExpectedSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.Unknown
        mvarFoundSegmentType = GarroTix.BIAnalysis.ABC.ABCSegmentTypeEnum.Unknown

    End Sub


    ''' <summary>
    ''' Compares the cell's Value with a bare number using Double ordering: negative when Value is
    ''' smaller, 0 when equal, positive when larger.
    ''' </summary>
    Public Function CompareTo(ByVal other As Double) As Integer Implements System.IComparable(Of Double).CompareTo
        Return Me.Value.CompareTo(other)

    End Function


End Class
End Namespace
