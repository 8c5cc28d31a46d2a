' Rewrites header cells of a C1FlexGrid with the dotted unique name of the hierarchy stored in
' each cell's user data. It also maps a KPI's status or trend graphic style, plus the sign of a
' value, to an icon index, and holds subtotal grouping settings. The caption methods share the
' class's fixed row and column counts and its column axis and data array with the code that filled
' the grid. They read back the Heirarchy objects that this code left as user data in the fixed
' cells. DisplayHierarchyCaptionReset hands off to DisplayHierarchyCaptionFastReset when no data
' array is present.
Option Strict Off
Option Explicit On

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParser
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult


#Region "Sub Totals Client"

        'Sub-total Client

        ''' <summary>
        ''' Will display the axis hierarchy caption (one row only)
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <param name="MyIncludeData"></param>
        ''' <remarks></remarks>
        Public Sub DisplayHierarchyCaptionReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            ' Without a column axis the grid is left exactly as it is, and Redraw is not changed.
            If mvarColumnAxis Is Nothing Then
                Exit Sub
            End If
            ' With no data array, only the last fixed row's row-header captions are rewritten by
            ' the fast variant; the column-header rows keep their current text.
            If mvarDataArray Is Nothing Then
                DisplayHierarchyCaptionFastReset(MyGridControl, MyIncludeData)
                Exit Sub
            End If
            Dim mvarSearchString As String = ""
            Dim mvarHeirarchy As Heirarchy = Nothing

            With MyGridControl
                ' Painting is suspended so the many cell writes below repaint once, when Redraw is
                ' set back at the end.
                .Redraw = False
                ' An exception anywhere in here ends both loops early, but Catch swallows it, so
                ' control still reaches Redraw = True.
                Try
                    Dim mvarColumnCount As Integer = 0
                    Dim mvarRowCount As Integer = 0
                    Dim mvarLevelCount As Integer = 0
                    ' Each fixed header row is checked at the first non-fixed column, whose user
                    ' data tells which column-axis hierarchy that row shows.
                    For mvarRowCount = 0 To mvarFixedRowCount - 1
                        If .GetUserData(mvarRowCount, mvarFixedColumnCount) IsNot Nothing Then
                            ' GetType Is GetType(Heirarchy) matches only that exact type, so an
                            ' object of a derived type is skipped just like any other object.
                            If .GetUserData(mvarRowCount, mvarFixedColumnCount).GetType Is GetType(Heirarchy) Then
                                mvarHeirarchy = .GetUserData(mvarRowCount, mvarFixedColumnCount)
                                mvarSearchString = mvarHeirarchy.UniqueName
                                ' Example: "[Product].[Category]" becomes "[Product.Category]",
                                ' and the Substring below turns that into "Product.Category".
                                mvarSearchString = Replace(mvarSearchString, "].[", ".")
                                ' Drops the first and last characters. A name shorter than two
                                ' characters throws here, and the outer Catch then ends the whole
                                ' pass.
                                mvarSearchString = mvarSearchString.Substring(1, mvarSearchString.Length - 2)
                                ' Every data column of the row gets the same hierarchy name,
                                ' replacing the member captions that were there.
                                For mvarColumnCount = mvarFixedColumnCount To .Cols.Count - 1
                                    'Try to set the level
                                    Try
                                        .Item(mvarRowCount, mvarColumnCount) = mvarSearchString
                                    Catch ex As Exception
                                    End Try
                                Next
                            End If
                        End If
                    Next
                    'This is the captions
                    For mvarLevelCount = 0 To mvarFixedColumnCount - 1
                        ' Row mvarFixedRowCount - 2 is the second-to-last fixed row; with three
                        ' fixed rows this is row 1. Only its row-header columns are scanned.
                        If .GetUserData(mvarFixedRowCount - 2, mvarLevelCount) IsNot Nothing Then
                            If .GetUserData(mvarFixedRowCount - 2, mvarLevelCount).GetType Is GetType(Heirarchy) Then
                                mvarHeirarchy = .GetUserData(mvarFixedRowCount - 2, mvarLevelCount)
                                mvarSearchString = mvarHeirarchy.UniqueName
                                mvarSearchString = Replace(mvarSearchString, "].[", ".")
                                mvarSearchString = mvarSearchString.Substring(1, mvarSearchString.Length - 2)
                                Try
                                    ' Only the cell that holds the Heirarchy is replaced, not the
                                    ' whole row as in the loop above.
                                    .Item(mvarFixedRowCount - 2, mvarLevelCount) = mvarSearchString
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next
                Catch ex As Exception
                End Try
                ' Reached both after a normal finish and after a swallowed exception, so the grid
                ' always paints again here.
                .Redraw = True
            End With
        End Sub

        ''' <summary>
        ''' Will display the axis hierarchy caption only one row
        ''' </summary>
        ''' <param name="MyGridControl"></param>
        ''' <param name="MyIncludeData"></param>
        ''' <remarks></remarks>
        Public Sub DisplayHierarchyCaptionFastReset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False)
            ' Same guard as in DisplayHierarchyCaptionReset; this method needs no data array.
            If mvarColumnAxis Is Nothing Then
                Exit Sub
            End If
            Dim mvarSearchString As String = ""
            Dim mvarHeirarchy As Heirarchy = Nothing

            mvarSearchString = ""
            With MyGridControl
                .Redraw = False
                Dim mvarLevelCount As Integer = 0
                ' Covers row-header columns 0 to mvarFixedColumnCount - 1 of the last fixed row,
                ' the header row right above the data.
                For mvarLevelCount = 0 To mvarFixedColumnCount - 1
                    mvarSearchString = ""
                    If .GetUserData(mvarFixedRowCount - 1, mvarLevelCount) IsNot Nothing Then
                        If .GetUserData(mvarFixedRowCount - 1, mvarLevelCount).GetType Is GetType(Heirarchy) Then
                            mvarHeirarchy = .GetUserData(mvarFixedRowCount - 1, mvarLevelCount)
                            mvarSearchString = mvarHeirarchy.UniqueName
                            mvarSearchString = Replace(mvarSearchString, "].[", ".")
                            ' The same bracket-stripping conversion is used. No outer Try
                            ' surrounds this loop, so an exception from Substring or GetUserData
                            ' reaches the caller.
                            mvarSearchString = mvarSearchString.Substring(1, mvarSearchString.Length - 2)
                            ' Only the cell write is guarded; a failing write skips that one cell.
                            Try
                                .Item(mvarFixedRowCount - 1, mvarLevelCount) = mvarSearchString
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Next
                ' Painting resumes once every row-header caption has been visited.
                .Redraw = True
            End With
        End Sub

#End Region


#Region "KPI Rendering"

        'Return the index of the traffic light
        Private Function GetStatusIndex16(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
            ' -1 is returned for a missing KPI, a missing StatusGraphic or a style name not listed
            ' below, so callers must treat -1 as no icon.
            Dim mIndex As Integer = -1
            If MyKPI Is Nothing Then
                Return mIndex
            End If
            If MyKPI.StatusGraphic Is Nothing Then
                Return mIndex
            End If
            ' Both sides are upper-cased, so the match ignores case: "traffic light" selects the
            ' same indices as "Traffic Light".
            Select Case MyKPI.StatusGraphic.ToUpper
                ' Each style owns three consecutive indices, in the order positive, negative,
                ' zero; for Shapes they are 1, 2 and 3.
                Case "Shapes".ToUpper
                    If Value < 0 Then
                        mIndex = 2
                    Else
                        If Value = 0 Then
                            mIndex = 3
                        Else
                            mIndex = 1
                        End If
                    End If
                ' Example: Traffic Light with Value 5 gives 4, with -2 gives 5, and with 0 gives
                ' 6.
                Case "Traffic Light".ToUpper
                    If Value < 0 Then
                        mIndex = 5
                    Else
                        If Value = 0 Then
                            mIndex = 6
                        Else
                            mIndex = 4
                        End If
                    End If
                Case "Road Signs".ToUpper
                    If Value < 0 Then
                        mIndex = 8
                    Else
                        If Value = 0 Then
                            mIndex = 9
                        Else
                            mIndex = 7
                        End If
                    End If
                ' Ascending and descending gauges are separate styles with separate index triples
                ' (10 to 12 and 13 to 15).
                Case "Gauge - Ascending".ToUpper
                    If Value < 0 Then
                        mIndex = 11
                    Else
                        If Value = 0 Then
                            mIndex = 12
                        Else
                            mIndex = 10
                        End If
                    End If
                Case "Gauge - Descending".ToUpper
                    If Value < 0 Then
                        mIndex = 14
                    Else
                        If Value = 0 Then
                            mIndex = 15
                        Else
                            mIndex = 13
                        End If
                    End If
                Case "Thermometer".ToUpper
                    If Value < 0 Then
                        mIndex = 17
                    Else
                        If Value = 0 Then
                            mIndex = 18
                        Else
                            mIndex = 16
                        End If
                    End If
                Case "Cylinder".ToUpper
                    If Value < 0 Then
                        mIndex = 20
                    Else
                        If Value = 0 Then
                            mIndex = 21
                        Else
                            mIndex = 19
                        End If
                    End If
                Case "Smiley Face".ToUpper
                    If Value < 0 Then
                        mIndex = 23
                    Else
                        If Value = 0 Then
                            mIndex = 24
                        Else
                            mIndex = 22
                        End If
                    End If
                ' Variance Arrow closes the status range at 27; trend indices start at 28, so the
                ' status and trend ranges never overlap.
                Case "Variance Arrow".ToUpper
                    If Value < 0 Then
                        mIndex = 26
                    Else
                        If Value = 0 Then
                            mIndex = 27
                        Else
                            mIndex = 25
                        End If
                    End If
            End Select


            ' Only the sign of Value matters, so any positive value maps to the same index as 1.
            Return mIndex

        End Function


        'Return the index of the Trend Light
        Private Function GetTrendIndex16(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
            ' The same -1 rule as for status applies to a missing KPI, a missing TrendGraphic or
            ' an unknown style.
            Dim mIndex As Integer = -1
            If MyKPI Is Nothing Then
                Return mIndex
            End If
            If MyKPI.TrendGraphic Is Nothing Then
                Return mIndex
            End If
            ' Unlike the status lookup there is no ToUpper here, so the name must match exactly;
            ' "standard arrow" returns -1.
            Select Case MyKPI.TrendGraphic
                ' Standard Arrow: positive gives 28, negative 29, zero 30.
                Case "Standard Arrow"
                    If Value < 0 Then
                        mIndex = 29
                    Else
                        If Value = 0 Then
                            mIndex = 30
                        Else
                            mIndex = 28
                        End If
                    End If
                Case "Status Arrow - Ascending"
                    If Value < 0 Then
                        mIndex = 32
                    Else
                        If Value = 0 Then
                            mIndex = 33
                        Else
                            mIndex = 31
                        End If
                    End If
                Case "Status Arrow - Descending"
                    If Value < 0 Then
                        mIndex = 35
                    Else
                        If Value = 0 Then
                            mIndex = 36
                        Else
                            mIndex = 34
                        End If
                    End If
                ' "Smiley Face" is also a status style, but here it maps to 37 to 39 rather than
                ' 22 to 24.
                Case "Smiley Face"
                    If Value < 0 Then
                        mIndex = 38
                    Else
                        If Value = 0 Then
                            mIndex = 39
                        Else
                            mIndex = 37
                        End If
                    End If
            End Select


            ' Trend indices run from 28 to 39, three per style.
            Return mIndex

        End Function

        ''' <summary>
        ''' Returns the same index as GetStatusIndex16 for every input, so a change to one index
        ''' table must also be made in the other to keep them in step.
        ''' </summary>
        Private Function GetStatusIndex32(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
            Dim mIndex As Integer = -1
            If MyKPI Is Nothing Then
                Return mIndex
            End If
            If MyKPI.StatusGraphic Is Nothing Then
                Return mIndex
            End If
            ' Case-insensitive, as in GetStatusIndex16.
            Select Case MyKPI.StatusGraphic.ToUpper
                Case "Shapes".ToUpper
                    If Value < 0 Then
                        mIndex = 2
                    Else
                        If Value = 0 Then
                            mIndex = 3
                        Else
                            mIndex = 1
                        End If
                    End If
                Case "Traffic Light".ToUpper
                    If Value < 0 Then
                        mIndex = 5
                    Else
                        If Value = 0 Then
                            mIndex = 6
                        Else
                            mIndex = 4
                        End If
                    End If
                Case "Road Signs".ToUpper
                    If Value < 0 Then
                        mIndex = 8
                    Else
                        If Value = 0 Then
                            mIndex = 9
                        Else
                            mIndex = 7
                        End If
                    End If
                Case "Gauge - Ascending".ToUpper
                    If Value < 0 Then
                        mIndex = 11
                    Else
                        If Value = 0 Then
                            mIndex = 12
                        Else
                            mIndex = 10
                        End If
                    End If
                Case "Gauge - Descending".ToUpper
                    If Value < 0 Then
                        mIndex = 14
                    Else
                        If Value = 0 Then
                            mIndex = 15
                        Else
                            mIndex = 13
                        End If
                    End If
                Case "Thermometer".ToUpper
                    If Value < 0 Then
                        mIndex = 17
                    Else
                        If Value = 0 Then
                            mIndex = 18
                        Else
                            mIndex = 16
                        End If
                    End If
                Case "Cylinder".ToUpper
                    If Value < 0 Then
                        mIndex = 20
                    Else
                        If Value = 0 Then
                            mIndex = 21
                        Else
                            mIndex = 19
                        End If
                    End If
                Case "Smiley Face".ToUpper
                    If Value < 0 Then
                        mIndex = 23
                    Else
                        If Value = 0 Then
                            mIndex = 24
                        Else
                            mIndex = 22
                        End If
                    End If
                Case "Variance Arrow".ToUpper
                    If Value < 0 Then
                        mIndex = 26
                    Else
                        If Value = 0 Then
                            mIndex = 27
                        Else
                            mIndex = 25
                        End If
                    End If
            End Select


            Return mIndex

        End Function
        ''' <summary>
        ''' Mirrors GetTrendIndex16 exactly, including the case-sensitive match and the 28 to 39
        ''' range.
        ''' </summary>
        Private Function GetTrendIndex32(ByRef MyKPI As KPI, ByVal Value As Integer) As Integer
            Dim mIndex As Integer = -1
            If MyKPI Is Nothing Then
                Return mIndex
            End If
            If MyKPI.TrendGraphic Is Nothing Then
                Return mIndex
            End If
            ' No ToUpper, so a style name that differs only in case falls through to -1.
            Select Case MyKPI.TrendGraphic
                Case "Standard Arrow"
                    If Value < 0 Then
                        mIndex = 29
                    Else
                        If Value = 0 Then
                            mIndex = 30
                        Else
                            mIndex = 28
                        End If
                    End If
                Case "Status Arrow - Ascending"
                    If Value < 0 Then
                        mIndex = 32
                    Else
                        If Value = 0 Then
                            mIndex = 33
                        Else
                            mIndex = 31
                        End If
                    End If
                Case "Status Arrow - Descending"
                    If Value < 0 Then
                        mIndex = 35
                    Else
                        If Value = 0 Then
                            mIndex = 36
                        Else
                            mIndex = 34
                        End If
                    End If
                Case "Smiley Face"
                    If Value < 0 Then
                        mIndex = 38
                    Else
                        If Value = 0 Then
                            mIndex = 39
                        Else
                            mIndex = 37
                        End If
                    End If
            End Select


            ' -1 again means no icon for this KPI.
            Return mIndex

        End Function

#End Region

#Region "SubTotals"



        ''' <summary>
        ''' 'This section will display the query results with sub-totals
        ''' </summary>
        ''' <param name="MySourceGridControl"></param>
        ''' <param name="MyTargetGridControl"></param>
        ''' <param name="MyFixedColumnCount"></param>
        ''' <param name="MyFixedRowCount"></param>
        ''' <remarks></remarks>
        Public Sub ShowQueryResultsSubTotals(ByRef MySourceGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByRef MyTargetGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyFixedColumnCount As Integer = 0, Optional ByRef MyFixedRowCount As Integer = 0)

        End Sub

        'DoIHaveSubtotalsGrouping
        ''' <summary>
        ''' Defaults to False until a caller sets it. The value is stored as given, with no check
        ''' against the grid.
        ''' </summary>
        Public Property DoIHaveSubtotalsGrouping() As Boolean Implements ITableResult.DoIHaveSubtotalsGrouping
            Get
                Return bDoIHaveSubtotalsGrouping
            End Get
            Set(ByVal Value As Boolean)
                bDoIHaveSubtotalsGrouping = Value
            End Set
        End Property

        'SubtotalsGroupingColumn
        ''' <summary>
        ''' Defaults to 0. It is not checked against the grid's column count when set.
        ''' </summary>
        Public Property SubtotalsGroupingColumn() As Integer Implements ITableResult.SubtotalsGroupingColumn
            Get
                Return iSubtotalsGroupingColumn
            End Get
            Set(ByVal Value As Integer)
                iSubtotalsGroupingColumn = Value
            End Set
        End Property

        'SubtotalsGroupingColumnString
        Public Property SubtotalsGroupingColumnString() As String Implements ITableResult.SubtotalsGroupingColumnString
            Get
                Return sSubtotalsGroupingColumn
            End Get
            Set(ByVal Value As String)
                ' Stored as given. This field and SubtotalsGroupingColumn are independent, so
                ' setting one does not update the other.
                sSubtotalsGroupingColumn = Value
            End Set
        End Property

        'DoIHaveSubtotalsColumnsType( 'Get columns type
        Public Property DoIHaveSubtotalsColumnsType() As Boolean Implements ITableResult.DoIHaveSubtotalsColumnsType
            Get
                Return bDoIHaveSubtotalsColumnsType
            End Get
            Set(ByVal Value As Boolean)
                ' Stored as given, with no link to SubtotalsColumnsTypeNumber.
                bDoIHaveSubtotalsColumnsType = Value
            End Set
        End Property

        'SubtotalsColumnsType
        Public Property SubtotalsColumnsTypeNumber() As Integer Implements ITableResult.SubtotalsColumnsTypeNumber
            Get
                Return iSubtotalsColumnsTypeNumber
            End Get
            Set(ByVal Value As Integer)
                ' Any integer is accepted, including negative values.
                iSubtotalsColumnsTypeNumber = Value
            End Set
        End Property

        'SubtotalsFields( Add a subtotal
        Public Sub SubTotalsColTypesAdd(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesAdd
            Dim mySearchString As String = ""


        End Sub

        'SubtotalsFields( Remove a subtotal
        Public Sub SubTotalsColTypesRemove(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesRemove
            Dim mySearchString As String = ""


        End Sub

        'SubtotalsFields( Clear the subtotals
        Public Sub SubTotalsColTypesClear(ByVal Kkey As String, ByVal Vvalue As String) Implements ITableResult.SubTotalsColTypesClear
            Dim mySearchString As String = ""


        End Sub

        Public Function SubTotalReturnPrefix(ByVal jj As Integer) As String
            Dim mySearchString As String = ""
            ' Returns the zeros needed to pad jj to five digits when placed in front of it.
            ' Example: 7 gives "0000" ("00007"), 42 gives "000" ("00042"), and 999 gives "00"
            ' ("00999"). A negative jj also gets "0000".
            If jj < 10 Then
                mySearchString = "0000"
            ElseIf jj < 100 Then
                mySearchString = "000"
            ElseIf jj < 1000 Then
                mySearchString = "00"
            Else
                ' From 1000 upward there is always one zero. 1234 becomes "01234", but 12345
                ' becomes "012345", so values of 10000 and above are no longer five digits wide.
                mySearchString = "0"
            End If

            ' Only the padding is returned; the caller joins it to the number.
            Return mySearchString
        End Function

#End Region

#Region "Removers"


        Private Sub OnMenu_RowNumbersRemove(ByRef MySourceGridControl As C1.Win.C1FlexGrid.C1FlexGrid)

        End Sub

#End Region


    End Class
End Namespace
