' Resizes the grid's rows to fit their contents when hierarchy styles apply, holds the two
' auto-size threshold settings, copies format and alignment between cell styles, and maps KPI
' status and trend values to small icon indices. The resizing uses the class's shared state: the
' style collection keyed by hierarchy unique name, the column and row hierarchy lists, the fixed,
' sum and data row counts, and the skip flags. The KPI lookups are pure functions of a graphic
' name and the sign of a value, returning -1 when nothing matches. Status indices run from 1 to 27
' and trend indices from 28 to 39, so the two ranges never overlap.
Option Strict On
Option Explicit On
Imports System.Web
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid
Imports AdomdConstants.AdomdConstants

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

    ''' <summary>
    ''' Resizes rows in two independent passes: header rows when a column hierarchy is styled, then
    ''' data rows when a row hierarchy is styled. Each pass runs at most once, however many
    ''' hierarchies match.
    ''' </summary>
    Private Sub AutoSizeRowAndCol_HierarchyStyles(ByRef MyGridControl As C1FlexGrid)
        'Ezt azért van, mivel az onfrissitem => A fixedRowC változását saját függvényekkel kell elérjme
        'nem ezekkel, hogy eltűnjön az árnyékolás, viszont ekkor erre nincs idő, mivel picit később újra lefut a
        'FrissitCellameretModositok hívás, hogy mégis teljesen frissüljön a dolog.
        MyGridControl.Redraw = False

        ' A single loop variable serves both passes; its type is the same for column and row
        ' hierarchies.
        Dim MyColHier As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy
        Dim iCount As Integer, iRowCount As Integer
        ' With no styles at all, neither pass runs. Redraw has already been switched off by the
        ' time this exit is taken.
        If HierarchyStyleCollection.Count = 0 Then GoTo EndOfRoutine
        ' This flag gates the header-row pass, which calls AutoSizeRow and not any column sizing.
        If Not bAutosizeColForceSkip Then
            ' The first column hierarchy whose unique name has a style triggers the pass. The GoTo
            ' then leaves the loop, so a second styled hierarchy does not resize the same rows
            ' again.
            For Each MyColHier In ColumnHeirarchies
                If HierarchyStyleCollection.ContainsKey(MyColHier.HierarchyUniqueName) Then
                    ' Covers the fixed header rows 0 to FixedRowCount-1. For example,
                    ' FixedRowCount = 2 resizes rows 0 and 1. When FixedRowCount is 0 the loop
                    ' body never runs.
                    For iRowCount = 0 To (FixedRowCount - 1)
                        MyGridControl.AutoSizeRow(iRowCount)
                    Next
                    GoTo Colutan
                End If
            Next
Colutan:
        End If
        ' The data-row pass needs both the skip flag to be clear and DoWeHaveRowheight to be
        ' false. An existing row height therefore suppresses autosizing of the body rows.
        If Not bAutosizeRowForceSkip Then
            If Not DoWeHaveRowheight Then
                For Each MyColHier In RowHeirarchies
                    If HierarchyStyleCollection.ContainsKey(MyColHier.HierarchyUniqueName) Then
                        ' Starts just after the header rows and covers the sum rows plus the data
                        ' rows. For example, FixedRowCount 2, SumRowCount 1 and RowCount 10 give
                        ' rows 2 through 12.
                        For iCount = FixedRowCount To (FixedRowCount + SumRowCount + RowCount - 1)
                            MyGridControl.AutoSizeRow(iCount)
                        Next
                        ' Leaves the hierarchy loop after the first styled row hierarchy, for the
                        ' same reason as the header pass.
                        GoTo Rowutan
                    End If
                Next
Rowutan:
            End If
        End If
EndOfRoutine:
    End Sub

    ''' <summary>
    ''' Plain accessor over iAutoSizeColTreshold. The setter applies no range check, so zero or a
    ''' negative value is stored as given.
    ''' </summary>
    Public Property AutoSizeColTreshold() As Int32
        Get
            Return iAutoSizeColTreshold
        End Get
        Set(ByVal value As Int32)
            iAutoSizeColTreshold = value
        End Set
    End Property

    ''' <summary>
    ''' Plain accessor over iAutoSizeRowTreshold. Like the column threshold, any Int32 is accepted
    ''' unchanged.
    ''' </summary>
    Public Property AutoSizeRowTreshold() As Int32
        Get
            Return iAutoSizeRowTreshold
        End Get
        Set(ByVal value As Int32)
            iAutoSizeRowTreshold = value
        End Set
    End Property

    ''' <summary>
    ''' Copies only Format and TextAlign; every other property of StyleToReturn keeps its current
    ''' value.
    ''' </summary>
    Private Function CellStyleClone(ByVal StyleToReturn As CellStyle, ByVal StyleToClone As CellStyle) As CellStyle
        StyleToReturn.Format = StyleToClone.Format
        StyleToReturn.TextAlign = StyleToClone.TextAlign
        ' Returns the same instance that was passed in, now modified, rather than a new style.
        Return StyleToReturn
    End Function

    ''' <summary>
    ''' Returns -1 when the KPI is Nothing, when it has no status graphic, or when the graphic name
    ''' matches none of the cases. Otherwise only the sign of Value matters.
    ''' </summary>
    Private Function GetStatusIndex16(ByRef MyKPI As QueryStaticReportKPI, ByVal Value As Int32) As Int32
        GetStatusIndex16 = -1
        If MyKPI Is Nothing Then
            Exit Function
        End If
        If MyKPI.StatusGraphic Is Nothing Then
            Exit Function
        End If
        ' Both sides are upper-cased, so "traffic light" and "TRAFFIC LIGHT" hit the same case.
        Select Case MyKPI.StatusGraphic.ToUpper
            ' Each graphic owns three consecutive indices starting at a base (1, 4, 7 … 25). A
            ' positive value gives the base, a negative value base+1, and zero base+2. For
            ' example, Shapes with Value 5 returns 1, with -3 returns 2, and with 0 returns 3.
            Case "Shapes".ToUpper
                'Circle with Check
                'Circle with X
                'Circle with !
                If Value < 0 Then
                    GetStatusIndex16 = 2
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 3
                Else
                    GetStatusIndex16 = 1
                End If
            ' Base 4: a positive value gives 4, a negative one 5, and zero 6.
            Case "Traffic Light".ToUpper
                'Green Light 
                'Stop Light
                'Red Light
                If Value < 0 Then
                    GetStatusIndex16 = 5
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 6
                Else
                    GetStatusIndex16 = 4
                End If
            Case "Road Signs".ToUpper
                'Stop Sign 
                'Yield Sign 
                'Go Sign
                If Value < 0 Then
                    GetStatusIndex16 = 8
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 9
                Else
                    GetStatusIndex16 = 7
                End If
            ' The ascending and descending gauges are distinct names with separate bases, 10 and
            ' 13.
            Case "Gauge - Ascending".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex16 = 11
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 12
                Else
                    GetStatusIndex16 = 10
                End If
            Case "Gauge - Descending".ToUpper
                'Empty
                'Half
                'Full
                If Value < 0 Then
                    GetStatusIndex16 = 14
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 15
                Else
                    GetStatusIndex16 = 13
                End If
            Case "Thermometer".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex16 = 17
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 18
                Else
                    GetStatusIndex16 = 16
                End If
            Case "Cylinder".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex16 = 20
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 21
                Else
                    GetStatusIndex16 = 19
                End If
            ' Status "Smiley Face" uses 22 to 24. The trend lookup's "Smiley Face" uses a
            ' different range, 37 to 39.
            Case "Smiley Face".ToUpper
                ' Happy face
                ' Neutral face
                ' Sad face
                If Value < 0 Then
                    GetStatusIndex16 = 23
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 24
                Else
                    GetStatusIndex16 = 22
                End If
            ' The last status base is 25, so the highest status index is 27, just below the trend
            ' range.
            Case "Variance Arrow".ToUpper
                ' Up Arrow
                ' Straight Right Arrow
                ' Down Arrow
                If Value < 0 Then
                    GetStatusIndex16 = 26
                ElseIf Value = 0 Then
                    GetStatusIndex16 = 27
                Else
                    GetStatusIndex16 = 25
                End If
            ' Unrecognised names fall through with the initial -1 still set.
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Same -1 rules as the status lookup, applied to TrendGraphic. The indices continue after the
    ''' status range, 28 to 39, so a trend index never equals a status index.
    ''' </summary>
    Private Function GetTrendIndex16(ByRef MyKPI As QueryStaticReportKPI, ByVal Value As Int32) As Int32
        GetTrendIndex16 = -1
        If MyKPI Is Nothing Then
            Exit Function
        End If
        If MyKPI.TrendGraphic Is Nothing Then
            Exit Function
        End If
        ' Unlike the status lookup, no ToUpper is applied here. A name matches only with this
        ' exact casing, and "standard arrow" returns -1.
        Select Case MyKPI.TrendGraphic
            ' Base 28: a positive value gives 28, a negative one 29, and zero 30.
            Case "Standard Arrow"
                ' Up Arrow
                ' Straight Right Arrow
                ' Down Arrow
                If Value < 0 Then
                    GetTrendIndex16 = 29
                ElseIf Value = 0 Then
                    GetTrendIndex16 = 30
                Else
                    GetTrendIndex16 = 28
                End If
            ' Base 31. For example, Value 0 returns 33.
            Case "Status Arrow - Ascending"
                ' Up Arrow
                ' Down arrow
                ' Right Arrow
                If Value < 0 Then
                    GetTrendIndex16 = 32
                ElseIf Value = 0 Then
                    GetTrendIndex16 = 33
                Else
                    GetTrendIndex16 = 31
                End If
            ' Base 34: the results are 34, 35 and 36 for positive, negative and zero values.
            Case "Status Arrow - Descending"
                ' Up Arrow
                ' Down arrow
                ' Right Arrow
                If Value < 0 Then
                    GetTrendIndex16 = 35
                ElseIf Value = 0 Then
                    GetTrendIndex16 = 36
                Else
                    GetTrendIndex16 = 34
                End If
            ' Base 37. For example, a Smiley Face trend with Value -2 returns 38, while the status
            ' lookup gives 23 for the same input.
            Case "Smiley Face"
                If Value < 0 Then
                    GetTrendIndex16 = 38
                ElseIf Value = 0 Then
                    GetTrendIndex16 = 39
                Else
                    GetTrendIndex16 = 37
                End If
            ' Unmatched trend names leave the result at -1.
            Case Else
        End Select
    End Function

    ''' <summary>
    ''' Returns exactly the same index as GetStatusIndex16 for every KPI and value, including -1 for
    ''' Nothing or unknown names. Callers get identical numbers from both.
    ''' </summary>
    Private Function GetStatusIndex32(ByRef MyKPI As QueryStaticReportKPI, ByVal Value As Int32) As Int32
        GetStatusIndex32 = -1
        If MyKPI Is Nothing Then
            Exit Function
        End If
        If MyKPI.StatusGraphic Is Nothing Then
            Exit Function
        End If
        ' Same case-insensitive comparison as in the 16 variant.
        Select Case MyKPI.StatusGraphic.ToUpper
            Case "Shapes".ToUpper
                'Circle with Check
                'Circle with X
                'Circle with !
                If Value < 0 Then
                    GetStatusIndex32 = 2
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 3
                Else
                    GetStatusIndex32 = 1
                End If
            Case "Traffic Light".ToUpper
                'Green Light 
                'Stop Light
                'Red Light
                If Value < 0 Then
                    GetStatusIndex32 = 5
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 6
                Else
                    GetStatusIndex32 = 4
                End If
            Case "Road Signs".ToUpper
                'Stop Sign 
                'Yield Sign 
                'Go Sign
                If Value < 0 Then
                    GetStatusIndex32 = 8
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 9
                Else
                    GetStatusIndex32 = 7
                End If
            Case "Gauge - Ascending".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex32 = 11
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 12
                Else
                    GetStatusIndex32 = 10
                End If
            Case "Gauge - Descending".ToUpper
                'Empty
                'Half
                'Full
                If Value < 0 Then
                    GetStatusIndex32 = 14
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 15
                Else
                    GetStatusIndex32 = 13
                End If
            Case "Thermometer".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex32 = 17
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 18
                Else
                    GetStatusIndex32 = 16
                End If
            Case "Cylinder".ToUpper
                'Full 
                'Half
                'Empty
                If Value < 0 Then
                    GetStatusIndex32 = 20
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 21
                Else
                    GetStatusIndex32 = 19
                End If
            Case "Smiley Face".ToUpper
                ' Happy face
                ' Neutral face
                ' Sad face
                If Value < 0 Then
                    GetStatusIndex32 = 23
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 24
                Else
                    GetStatusIndex32 = 22
                End If
            ' The last status case again ends the range at 27.
            Case "Variance Arrow".ToUpper
                ' Up Arrow
                ' Straight Right Arrow
                ' Down Arrow
                If Value < 0 Then
                    GetStatusIndex32 = 26
                ElseIf Value = 0 Then
                    GetStatusIndex32 = 27
                Else
                    GetStatusIndex32 = 25
                End If
            Case Else
        End Select
    End Function
    ''' <summary>
    ''' Gives the same results as GetTrendIndex16 case by case, with the same case-sensitive name
    ''' match and the range 28 to 39.
    ''' </summary>
    Private Function GetTrendIndex32(ByRef MyKPI As QueryStaticReportKPI, ByVal Value As Int32) As Int32
        GetTrendIndex32 = -1
        If MyKPI Is Nothing Then
            Exit Function
        End If
        If MyKPI.TrendGraphic Is Nothing Then
            Exit Function
        End If
        ' The match is exact and case-sensitive, as in the 16 variant.
        Select Case MyKPI.TrendGraphic
            Case "Standard Arrow"
                ' Up Arrow
                ' Straight Right Arrow
                ' Down Arrow
                If Value < 0 Then
                    GetTrendIndex32 = 29
                ElseIf Value = 0 Then
                    GetTrendIndex32 = 30
                Else
                    GetTrendIndex32 = 28
                End If
            Case "Status Arrow - Ascending"
                ' Up Arrow
                ' Down arrow
                ' Right Arrow
                If Value < 0 Then
                    GetTrendIndex32 = 32
                ElseIf Value = 0 Then
                    GetTrendIndex32 = 33
                Else
                    GetTrendIndex32 = 31
                End If
            Case "Status Arrow - Descending"
                ' Up Arrow
                ' Down arrow
                ' Right Arrow
                If Value < 0 Then
                    GetTrendIndex32 = 35
                ElseIf Value = 0 Then
                    GetTrendIndex32 = 36
                Else
                    GetTrendIndex32 = 34
                End If
            ' Smiley Face trend, base 37: 37, 38 and 39 for positive, negative and zero values.
            Case "Smiley Face"
                If Value < 0 Then
                    GetTrendIndex32 = 38
                ElseIf Value = 0 Then
                    GetTrendIndex32 = 39
                Else
                    GetTrendIndex32 = 37
                End If
            Case Else
        End Select
    End Function
End Class
End Namespace
