' Produces two things for a tabular OLAP result: a numeric matrix of one measure's values, and MDX
' text that swaps one hierarchy's members on the column or row axis for a given set.
' GetMeasureDataFull reads the QueryTableCell grid in mvarDataArray, checks each cell against
' QueryMeasures, and returns a 1-based Double array whose layout depends on MeasuresAxisPosition.
' GetReplaceDimensionMdx assembles a pipe-separated SELECT from the result's WithClause,
' QueryAxisObjects, CubeName and WhereClause, then hands the text to
' CommonRoutines.OptimizeMdxCommand. MeasuresInROWSdataRightCorner adds up rows below the data
' area and passes each total to MeasuresInROWCorner. All three rely on the partial class's shared
' counters mvarFixedRowCount, mvarFixedColumnCount, mvarRowCount and mvarSumColumnCount, so those
' must describe the current grid and data array before these methods are called.
Imports System
Imports GarroTix.Orion.Core
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports GarroTix.CP3.Expressions
Imports C1.C1Preview
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Common
Imports GarroTix.Strings
Imports GarroTix.Queries
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ErrorHandling
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.QueryEngine

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult
    Implements ITableResult

    ''' <summary>
    ''' Handles the base class's PropertyChangeEvent for this instance; the body is empty, so a
    ''' property change does no work here.
    ''' </summary>
    Private Sub QueryTableResult_PropertyChangeEvent(ByRef MySender As QueryResult, ByVal MyProperty As PropertyEnum, ByRef MyData As Object) Handles Me.PropertyChangeEvent

    End Sub

    ''' <summary>
    ''' Returns a Double matrix with lower bounds of 1 that holds every numeric value of MyMeasure
    ''' found in mvarDataArray. Only cells whose measure exists in QueryMeasures and is flagged
    ''' IsNumeric are written. Cells of that measure that are not numeric stay 0. It returns Nothing
    ''' when MeasuresAxisPosition is neither 0 nor 1.
    ''' </summary>
    Public Function GetMeasureDataFull(ByRef MyMeasure As QueryMeasure, ByRef MyGridControl As C1FlexGrid) As System.Array

        Dim DataFieldString As QueryTableCell, IsColNumeric As Boolean, ColIndex As Integer, ColMeasureCount As Integer, RowMeasureCount As Integer, RowIndex As Integer, ColArrayCount As Integer, RowArrayCount As Integer
        Dim myCol() As Integer, myRow() As Integer
        Dim myRowMeasureArray As Array = Nothing

        ' The sizing pass reads a single line of the data array: row mvarFixedRowCount when
        ' measures lie across columns, or column mvarFixedColumnCount when they lie down rows.
        Dim StartIndexOfColumnMeasures As Integer
        Dim StartIndexOfRowMeasures As Integer
        StartIndexOfColumnMeasures = mvarFixedRowCount
        StartIndexOfRowMeasures = mvarFixedColumnCount

        ' The result is assigned again only at the end, so an unmatched MeasuresAxisPosition
        ' leaves it as Nothing.
        GetMeasureDataFull = Nothing
        Select Case MeasuresAxisPosition

            ' Position 0 means measure cells repeat across the columns. Each data-array row
            ' becomes one output row, and each matching cell in that row takes the next output
            ' column.
            Case 0

                RowArrayCount = 0
                RowMeasureCount = 0

                ' The output width is the number of cells in row StartIndexOfColumnMeasures that
                ' carry this measure. Later rows are written assuming they have no more matching
                ' cells than this one.
                For ColIndex = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                    DataFieldString = CType(mvarDataArray.GetValue(StartIndexOfColumnMeasures, ColIndex), QueryTableCell)
                    If DataFieldString.CellMeasure.Equals(MyMeasure.MeasureName) Then
                        RowMeasureCount += 1
                    End If
                Next ColIndex

                ' One output row for every data-array row, fixed rows included. For example,
                ' bounds 0 to 3 give 4.
                RowArrayCount = mvarDataArray.GetUpperBound(0) - mvarDataArray.GetLowerBound(0) + 1

                ' Lengths are {rows, matches} and lower bounds are {1, 1}. With 4 rows and 2
                ' matching columns, the valid indices are (1..4, 1..2).
                myCol = New Int32() {RowArrayCount, RowMeasureCount}
                myRow = New Int32() {1, 1}
                myRowMeasureArray = Array.CreateInstance(GetType(Double), myCol, myRow)

                ColArrayCount = 0
                RowMeasureCount = 0

                For RowIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    ' ColArrayCount is the 1-based output row. It advances for every data-array
                    ' row, even when that row has no matching cells.
                    ColArrayCount += 1
                    RowMeasureCount = 0
                    For ColIndex = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        DataFieldString = CType(mvarDataArray.GetValue(RowIndex, ColIndex), QueryTableCell)
                        ' The QueryMeasures lookup is repeated so that cells of a measure that is
                        ' missing from the collection, or not numeric, are skipped and do not take
                        ' an output column.
                        If DataFieldString.CellMeasure.Equals(MyMeasure.MeasureName) AndAlso Not Me.QueryMeasures(DataFieldString.CellMeasure) Is Nothing AndAlso _
                                Me.QueryMeasures(DataFieldString.CellMeasure).IsNumeric Then
                            RowMeasureCount += 1
                            ' Writes 0 first, so a non-numeric cell (IsNumericCell False) keeps 0
                            ' when none of the branches below apply.
                            myRowMeasureArray.SetValue(0, ColArrayCount, RowMeasureCount)

                            ' Values below -1.0E+308 become 0 instead of being clamped to the
                            ' negative limit. A value of -1.5E+308 is stored as 0.
                            If DataFieldString.IsNumericCell AndAlso CType(DataFieldString.ValueOriginal, Double) < -1.0E+308 Then
                                myRowMeasureArray.SetValue(0, ColArrayCount, RowMeasureCount)

                            ElseIf DataFieldString.IsNumericCell AndAlso CType(DataFieldString.ValueOriginal, Double) > 1.0E+308 Then

                                ' Values above 1.0E+308 are capped. A value of 1.5E+308 is stored
                                ' as 1.0E+308.
                                myRowMeasureArray.SetValue(1.0E+308, ColArrayCount, RowMeasureCount)
                            ElseIf DataFieldString.IsNumericCell Then
                                myRowMeasureArray.SetValue(CType(DataFieldString.ValueOriginal, Double), ColArrayCount, RowMeasureCount)
                            End If
                        End If
                    Next ColIndex
                Next RowIndex

            ' Position 1 means measure cells repeat down the rows. The output is sized as
            ' {matching rows, all columns}, the opposite shape to position 0.
            Case 1
                ColArrayCount = 0
                ColMeasureCount = 0
                For RowIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    ' Counts the rows whose cell in column StartIndexOfRowMeasures carries the
                    ' measure. That count becomes the output's first dimension.
                    DataFieldString = CType(mvarDataArray.GetValue(RowIndex, StartIndexOfRowMeasures), QueryTableCell)
                    If DataFieldString.CellMeasure.Equals(MyMeasure.MeasureName) Then
                        ColMeasureCount += 1
                    End If
                Next RowIndex
                ' Second dimension is the full column count of the data array. For example, bounds
                ' 0 to 5 give 6.
                RowArrayCount = mvarDataArray.GetUpperBound(1) - mvarDataArray.GetLowerBound(1) + 1

                myCol = New Int32() {ColMeasureCount, RowArrayCount}
                myRow = New Int32() {1, 1}
                myRowMeasureArray = Array.CreateInstance(GetType(Double), myCol, myRow)

                ColArrayCount = 0
                ColMeasureCount = 0
                For RowIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                    ColMeasureCount = 0
                    ' Reset for each data-array row, so that ColArrayCount moves forward only for
                    ' rows holding at least one matching numeric-measure cell.
                    IsColNumeric = False
                    For ColIndex = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                        DataFieldString = CType(mvarDataArray.GetValue(RowIndex, ColIndex), QueryTableCell)

                        If DataFieldString.CellMeasure.Equals(MyMeasure.MeasureName) AndAlso Not Me.QueryMeasures(DataFieldString.CellMeasure) Is Nothing AndAlso _
                                Me.QueryMeasures(DataFieldString.CellMeasure).IsNumeric Then
                            ' The first match in a row claims the next output row. With matches in
                            ' data rows 2 and 5 only, those rows land at output rows 1 and 2.
                            If Not IsColNumeric Then
                                IsColNumeric = True
                                ColArrayCount += 1
                            End If

                            ' Within an output row, matching cells fill columns 1, 2, 3 and so on,
                            ' in data-array column order.
                            ColMeasureCount += 1

                            ' Same sequence as in position 0: write a default of 0, map very
                            ' negative values to 0, cap large values at 1.0E+308, otherwise store
                            ' the value as Double.
                            myRowMeasureArray.SetValue(0, ColArrayCount, ColMeasureCount)

                            If DataFieldString.IsNumericCell AndAlso CType(DataFieldString.ValueOriginal, Double) < -1.0E+308 Then
                                myRowMeasureArray.SetValue(0, ColArrayCount, ColMeasureCount)

                            ElseIf DataFieldString.IsNumericCell AndAlso CType(DataFieldString.ValueOriginal, Double) > 1.0E+308 Then
                                myRowMeasureArray.SetValue(1.0E+308, ColArrayCount, ColMeasureCount)
                            ElseIf DataFieldString.IsNumericCell Then
                                myRowMeasureArray.SetValue(CType(DataFieldString.ValueOriginal, Double), ColArrayCount, ColMeasureCount)
                            End If
                        End If
                    Next ColIndex
                Next RowIndex
        End Select

        ' Hands back the matrix built in whichever case ran, or Nothing.
        GetMeasureDataFull = myRowMeasureArray

    End Function
    ''' <summary>
    ''' Builds an MDX SELECT in which the hierarchy MyHierarchy is replaced by the set MySet on the
    ''' axis chosen by MyIndex. The other hierarchies named in MyHeirarchies keep their current
    ''' members, taken from the matching QueryAxisObjects entry through GetExtractString. Clause
    ''' tokens are joined with "|" and then passed through CommonRoutines.OptimizeMdxCommand. Any
    ''' exception is caught and ignored, and the text built up to that point is returned.
    ''' </summary>
    Public Function GetReplaceDimensionMdx(ByRef MyHierarchy As Heirarchy, ByRef MyHeirarchies As CPStrings, ByVal MySet As String, ByVal myWithMemberExpression As String, ByVal MyIndex As TableAxisIndexEnum, ByVal MyWhereExpression As String, Optional ByVal MyCheckNonEmptyOnColumn As Boolean = True, Optional ByVal MyCheckNonEmptyOnRow As Boolean = True) As String


        Dim i As Integer
        Dim s1 As String, sDimProperty As String
        Dim s As String
        Dim ZS As String
        Dim sWhere As String = ""
        ' The function name itself is the accumulator. Each step appends to it, which is why the
        ' Catch below leaves a partial string as the result.
        GetReplaceDimensionMdx = ""
        sDimProperty = ""
        Try

            Dim innerIterator As Integer, j As Integer
            Dim s3 As String = ""

            s1 = ""

            ' If the result already has a WITH clause, any extra member expression is appended
            ' after it, and the combined text is passed through GetWithMdx. Without one, the
            ' member expression alone opens a new WITH.
            If WithClause <> "" Then
                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "WITH|" & (WithClause) & "|"

                If myWithMemberExpression <> "" Then
                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & myWithMemberExpression & "|"
                    GetReplaceDimensionMdx = GetWithMdx(GetReplaceDimensionMdx)
                End If
            Else
                If myWithMemberExpression <> "" Then GetReplaceDimensionMdx = GetReplaceDimensionMdx & "WITH|" & myWithMemberExpression & "|"
            End If

            ' Everything from here on is the SELECT body. Each axis is written as "set [DIMENSION
            ' PROPERTIES ...] ON AXIS(n)".
            GetReplaceDimensionMdx = GetReplaceDimensionMdx & "SELECT|"

            Select Case MyIndex

                ' Column case: the replaced set goes on AXIS(0), and AXIS(1) is copied from the
                ' existing row axis object.
                Case TableAxisIndexEnum.ColumnAxisTable
                    ' NON EMPTY is written only when the caller allows it and the query already
                    ' defines it on columns.
                    If MyCheckNonEmptyOnColumn Then
                        If IsNonEmptyDefinedOnColumn Then
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & "NON EMPTY|"
                        End If
                    End If

                    ' With no axis objects there are no other hierarchies to join, so the Else
                    ' branch places {MySet} alone on AXIS(0).
                    If QueryAxisObjects.Count > 0 Then

                        ' The set expression is chosen by how many hierarchies the column axis
                        ' holds. A count of 0 matches no case, so no set is written before
                        ' DIMENSION PROPERTIES and ON AXIS(0).
                        Select Case MyHeirarchies.Count
                            Case 1 'ako postoji 1 heirarchy onda je to onaj na kojem se nalazimo i kojeg podatak samo zamenjujemo, nemamo ostale
                                'pa je cwd samo mySet
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                            Case 2 'ako ima 2 onda se CrossJoin menja kada se CrossJoinuje sa Drill Expand elementom sa slicera
                                'ako ima vise onda se na drill expand element dodaje jos jedan CrossJoin i skup slicer elemenata
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"
                                ' Finds MyHierarchy's position. If it is not listed, the loop
                                ' finishes with innerIterator equal to Count, which for two
                                ' hierarchies takes the second branch below.
                                For innerIterator = 0 To MyHeirarchies.Count - 1

                                    If MyHeirarchies(innerIterator).Equals(MyHierarchy.UniqueName) Then Exit For

                                Next

                                'znaci ovo je prvi i na nema nikakvog ispred
                                If innerIterator = 0 Then

                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                    ' MyHierarchy is first, so the set goes on the left and the
                                    ' other hierarchy's current members go on the right. The
                                    ' result is CrossJoin({MySet}, extract(h1)).
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).GetExtractString(MyHeirarchies(MyHeirarchies.Count - 1))

                                Else

                                    ' MyHierarchy is second (or not found), so the order flips to
                                    ' CrossJoin(extract(h0), {MySet}).
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).GetExtractString(MyHeirarchies(0))
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                                End If

                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                            Case Is > 2 'ako ima vise od 2 onda se na drill expand element dodaje jos jedan CrossJoin i skup slicer elemenata


                                ' Same position search as above. An unlisted hierarchy leaves
                                ' innerIterator equal to Count, which reaches the Case Else below.
                                For innerIterator = 0 To MyHeirarchies.Count - 1

                                    If MyHeirarchies(innerIterator).Equals(MyHierarchy.UniqueName) Then Exit For

                                Next

                                s = ""

                                Select Case True

                                    ' MyHierarchy is first. All the other names are joined with
                                    ' commas into one string and extracted together. For h0, h1,
                                    ' h2 this gives CrossJoin({MySet}, extract("h1,h2")).
                                    Case innerIterator = 0  'dodati {} pre, a to je nakon svih postojecih (primar hier i ostali)

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"

                                        For i = 1 To MyHeirarchies.Count - 1

                                            If Not s = "" Then s = s & ","
                                            s = s & MyHeirarchies(i)

                                        Next

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).GetExtractString(s)

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                                    ' MyHierarchy is last, so the names before it are extracted
                                    ' together on the left. For h0, h1, h2 this gives
                                    ' CrossJoin(extract("h0,h1"), {MySet}).
                                    Case innerIterator = (MyHeirarchies.Count - 1) 'naci ostale elemente, na axis(0) dodati ispred

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"

                                        For i = 0 To MyHeirarchies.Count - 2

                                            If Not s = "" Then s = s & ","
                                            s = s & MyHeirarchies(i)

                                        Next

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).GetExtractString(s)
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"


                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                                    ' MyHierarchy is in the middle, or not found. A chain of
                                    ' nested CrossJoins is built, starting with the first two
                                    ' hierarchies and then adding one hierarchy per level.
                                    Case Else

                                        ' s1 holds the innermost pair, hierarchies 0 and 1.
                                        ' Hierarchy 1 is replaced by {MySet} when it is the
                                        ' target.
                                        s1 = ""

                                        s1 = s1 & "CrossJoin|"
                                        s1 = s1 & "(" & "|"
                                        s1 = s1 & QueryAxisObjects(0).GetExtractString(MyHeirarchies(0))
                                        s1 = s1 & "," & "|"
                                        If innerIterator = 1 Then
                                            s1 = s1 & "{" & "|"
                                            s1 = s1 & MySet & "|"
                                            s1 = s1 & "}" & "|"
                                        Else
                                            s1 = s1 & QueryAxisObjects(0).GetExtractString(MyHeirarchies(1))
                                        End If
                                        s1 = s1 & ")" & "|"

                                        'ovde zapocinje petlja
                                        j = MyHeirarchies.Count - 3
                                        If j >= 0 Then

                                            ' Writes Count-2 opening "CrossJoin(" tokens ahead of
                                            ' the inner pair. Each one is closed by the matching
                                            ' ")" written in the next loop.
                                            For i = 2 To MyHeirarchies.Count - 1
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"
                                            Next

                                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & s1
                                            ' For four hierarchies with the target at index 2,
                                            ' this produces
                                            ' CrossJoin(CrossJoin(CrossJoin(E(h0),E(h1)),{MySet}),E(h3)).
                                            For i = 2 To MyHeirarchies.Count - 1
                                                s3 = MyHeirarchies(i)
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                                If s3.Equals(MyHierarchy.UniqueName) Then
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                                                Else
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).GetExtractString(s3)
                                                End If
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"
                                            Next

                                        End If

                                End Select

                        End Select

                        ' Dimension properties come from the existing column axis object. They are
                        ' written only when that string is not empty.
                        sDimProperty = sDimProperty & QueryAxisObjects(0).DimensionPropertiesString(True)


                        If Not sDimProperty = "" Then
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & "DIMENSION PROPERTIES|"
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & sDimProperty & "|"
                        End If

                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(0)|"
                    Else ' ozn bez bulera
                        ' No axis objects exist, so the replacement set is the whole column axis.
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(0)|"
                    End If


                    ' A second axis object is copied onto AXIS(1). With MyCheckNonEmptyOnRow set,
                    ' its full AxisClause is used. Otherwise its NoDimensionPropertiesString is
                    ' used, followed by its dimension properties.
                    If QueryAxisObjects.Count > 1 Then
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                        If MyCheckNonEmptyOnRow Then
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).AxisClause & "|"
                        Else
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).NoDimensionPropertiesString
                            sDimProperty = ""
                            sDimProperty = QueryAxisObjects(1).DimensionPropertiesString(True)
                            If Not sDimProperty = "" Then
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "DIMENSION PROPERTIES|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & sDimProperty & "|"
                            End If
                        End If
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(1)|"
                    End If

                    ' The WHERE tuple merges the stored WhereClause with MyWhereExpression. For
                    ' "A" and "B" the result is "WHERE|( A|,|B| )". When only one is present it is
                    ' used alone, and when both are empty no WHERE is written.
                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "FROM|"
                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & CubeName & "|"
                    If Not WhereClause = "" Then
                        sWhere = WhereClause & "|"
                        If Not String.IsNullOrEmpty(MyWhereExpression) Then sWhere = sWhere & "," & "|"
                    End If
                    If Not String.IsNullOrEmpty(MyWhereExpression) Then sWhere = sWhere & MyWhereExpression & "|"
                    If Not sWhere = "" Then GetReplaceDimensionMdx = GetReplaceDimensionMdx & "WHERE|" & "( " & sWhere & " )"

                    ' Optimization runs only at the end of each axis case. A MyIndex value other
                    ' than these two returns just the WITH and SELECT tokens.
                    GetReplaceDimensionMdx = CommonRoutines.OptimizeMdxCommand(GetReplaceDimensionMdx)

                ' Row case, the mirror of the column case. AXIS(0) is copied from the existing
                ' column axis object, and the replaced set is built on AXIS(1) from
                ' QueryAxisObjects(1).
                Case TableAxisIndexEnum.RowAxisTable

                    ' The column axis text here depends only on MyCheckNonEmptyOnColumn. It
                    ' chooses between the stored AxisClause and NoDimensionPropertiesString plus
                    ' dimension properties.
                    If QueryAxisObjects.Count > 0 Then
                        If MyCheckNonEmptyOnColumn Then
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).AxisClause & "|"
                        Else
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(0).NoDimensionPropertiesString
                            sDimProperty = ""
                            sDimProperty = QueryAxisObjects(0).DimensionPropertiesString(True)
                            If Not sDimProperty = "" Then
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "DIMENSION PROPERTIES|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & sDimProperty & "|"
                            End If
                        End If
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(0)|"
                    End If


                    ' A row axis object must exist before the other row hierarchies can be
                    ' extracted around MySet. Otherwise the Else branch writes {MySet} alone on
                    ' AXIS(1).
                    If QueryAxisObjects.Count > 1 Then

                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"

                        If MyCheckNonEmptyOnRow Then
                            If IsNonEmptyDefinedOnRow Then
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "NON EMPTY|"
                            End If
                        End If

                        ' Same hierarchy-count rules as the column case, applied to the row axis
                        ' object. One hierarchy gives {MySet}, two give one CrossJoin, and more
                        ' give the nested or grouped forms.
                        Select Case MyHeirarchies.Count
                            Case 1

                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                            Case 2

                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"

                                For innerIterator = 0 To MyHeirarchies.Count - 1

                                    If MyHeirarchies(innerIterator).Equals(MyHierarchy.UniqueName) Then Exit For

                                Next

                                ' For two hierarchies: CrossJoin({MySet}, extract(h1)) when
                                ' MyHierarchy is first, otherwise CrossJoin(extract(h0), {MySet}).
                                If innerIterator = 0 Then

                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).GetExtractString(MyHeirarchies(MyHeirarchies.Count - 1))

                                Else

                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).GetExtractString(MyHeirarchies(0))
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                                End If

                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                            Case Is > 2

                                For innerIterator = 0 To MyHeirarchies.Count - 1

                                    If MyHeirarchies(innerIterator).Equals(MyHierarchy.UniqueName) Then Exit For

                                Next

                                ZS = ""

                                Select Case True

                                    ' The other row hierarchies are joined with commas into ZS and
                                    ' extracted in one call, as in the column case.
                                    Case innerIterator = 0  'dodati {} pre, a to je nakon svih postojecih (primar hier i ostali)

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"

                                        For i = 1 To MyHeirarchies.Count - 1

                                            If Not ZS = "" Then ZS = ZS & ","
                                            ZS = ZS & MyHeirarchies(i)

                                        Next

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).GetExtractString(ZS)

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                                    Case innerIterator = (MyHeirarchies.Count - 1) 'naci ostale elemente, na axis(0) dodati ispred

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"

                                        For i = 0 To MyHeirarchies.Count - 2

                                            If Not ZS = "" Then ZS = ZS & ","
                                            ZS = ZS & MyHeirarchies(i)

                                        Next

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).GetExtractString(ZS)
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"

                                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"

                                    ' Nested form for a middle or unlisted hierarchy. It builds
                                    ' the inner pair in s1, opens Count-2 extra CrossJoins, and
                                    ' adds the remaining hierarchies one level at a time.
                                    Case Else

                                        s1 = ""

                                        s1 = s1 & "CrossJoin|"
                                        s1 = s1 & "(" & "|"
                                        s1 = s1 & QueryAxisObjects(1).GetExtractString(MyHeirarchies(0))
                                        s1 = s1 & "," & "|"
                                        If innerIterator = 1 Then
                                            s1 = s1 & "{" & "|"
                                            s1 = s1 & MySet & "|"
                                            s1 = s1 & "}" & "|"
                                        Else
                                            s1 = s1 & QueryAxisObjects(1).GetExtractString(MyHeirarchies(1))
                                        End If
                                        s1 = s1 & ")" & "|"

                                        'ovde zapocinje petlja
                                        j = MyHeirarchies.Count - 3
                                        If j >= 0 Then

                                            For i = 2 To MyHeirarchies.Count - 1
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "CrossJoin|"
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "(" & "|"
                                            Next

                                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & s1
                                            For i = 2 To MyHeirarchies.Count - 1
                                                s3 = MyHeirarchies(i)
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                                                If s3.Equals(MyHierarchy.UniqueName) Then
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                                                Else
                                                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & QueryAxisObjects(1).GetExtractString(s3)
                                                End If
                                                GetReplaceDimensionMdx = GetReplaceDimensionMdx & ")" & "|"
                                            Next

                                        End If

                                End Select


                        End Select

                        ' Dimension properties for the rebuilt row axis come from the existing row
                        ' axis object.
                        sDimProperty = QueryAxisObjects(1).DimensionPropertiesString(True)

                        If Not sDimProperty = "" Then
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & "DIMENSION PROPERTIES|"
                            GetReplaceDimensionMdx = GetReplaceDimensionMdx & sDimProperty & "|"
                        End If

                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(1)|"

                    Else
                        ' With at most one axis object, {MySet} alone becomes AXIS(1). It is
                        ' written after the comma that separates it from AXIS(0).
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "," & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "{" & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & MySet & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "}" & "|"
                        GetReplaceDimensionMdx = GetReplaceDimensionMdx & "ON AXIS(1)|"
                    End If

                    ' FROM and WHERE are assembled exactly as in the column case.
                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & "FROM|"
                    GetReplaceDimensionMdx = GetReplaceDimensionMdx & CubeName & "|"
                    If Not WhereClause = "" Then
                        sWhere = WhereClause & "|"
                        If Not String.IsNullOrEmpty(MyWhereExpression) Then sWhere = sWhere & "," & "|"
                    End If
                    If Not String.IsNullOrEmpty(MyWhereExpression) Then sWhere = sWhere & MyWhereExpression & "|"
                    If Not sWhere = "" Then GetReplaceDimensionMdx = GetReplaceDimensionMdx & "WHERE|" & "( " & sWhere & " )"

                    GetReplaceDimensionMdx = CommonRoutines.OptimizeMdxCommand(GetReplaceDimensionMdx)

            End Select

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' For each row below the data rows, adds up the numeric cells across the data columns and
    ''' passes the total to MeasuresInROWCorner. The target is the first column of the right-hand
    ''' sum block. TipOperacije selects which arguments are passed, and exceptions are caught and
    ''' ignored.
    ''' </summary>
    Private Sub MeasuresInROWSdataRightCorner(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
        Dim r As Integer, c As Integer, ItemCount As Integer = 0, IsNumeric As Boolean = False, d As Double = 0
        Dim dTmp As Double, CV As Object
        Try
            Dim i As Integer
            ' Starts after the fixed rows and the data rows, so only the rows that follow them are
            ' processed.
            i = mvarFixedRowCount + mvarRowCount

            For r = i To ThisGrid.Rows.Count - 1
                dTmp = 0 : ItemCount = 0 : IsNumeric = False
                ' Covers the data columns between the fixed columns and the sum columns. With 2
                ' fixed, 8 total and 1 sum column, c runs from 2 to 6 and ItemCount ends at 5.
                For c = mvarFixedColumnCount To ThisGrid.Cols.Count - mvarSumColumnCount - 1
                    ItemCount = ItemCount + 1
                    CV = ThisGrid(r, c)
                    ' An empty cell is treated as 0 before the numeric test. ItemCount counts
                    ' every visited column, numeric or not.
                    If CV Is Nothing Then CV = 0
                    If CommonRoutines.IsNumericVariant(CV) Then
                        IsNumeric = True
                        dTmp = dTmp + CDbl(CV)
                    End If

                Next c

                ' "SUM" and "AVG" are matched ignoring case, but "PSET" only as written. Any other
                ' value makes no call for that row.
                If TipOperacije.ToUpper = "SUM" Then
                    MeasuresInROWCorner(ThisGrid, Nothing, r, ThisGrid.Cols.Count - mvarSumColumnCount, IsNumeric, dTmp, 1, MyStyle, StringFormat, "SUM")
                ElseIf TipOperacije.ToUpper = "AVG" Then
                    ' AVG passes the same total as SUM but uses ItemCount as the count argument in
                    ' place of 1, and still passes "SUM" as the operation. For cells 10, empty,
                    ' 20, a non-number and 30, it passes 60 and 5.
                    MeasuresInROWCorner(ThisGrid, Nothing, r, ThisGrid.Cols.Count - mvarSumColumnCount, IsNumeric, dTmp, ItemCount, MyStyle, StringFormat, "SUM")
                ElseIf TipOperacije = "PSET" Then
                    ' PSET ignores the computed total and passes 1 for both the value and the
                    ' count, with "PSET" as the operation.
                    MeasuresInROWCorner(ThisGrid, Nothing, r, ThisGrid.Cols.Count - mvarSumColumnCount, IsNumeric, 1, 1, MyStyle, StringFormat, TipOperacije)
                End If

            Next r
        Catch ex As Exception
        End Try
    End Sub

End Class
End Namespace
