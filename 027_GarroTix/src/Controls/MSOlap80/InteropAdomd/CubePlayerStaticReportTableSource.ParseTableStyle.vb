' Reconciles the stored table-style strings and two mode values on mvarIQueryTableStyle and
' mvarIQueryDisplayMode with the style objects and fields this class renders from. ParseTableStyle
' handles one property at a time. An empty stored string is filled from the local style object's
' BuildString. A non-empty one is first test-parsed by ParseTableStyleString against a throwaway
' style on GridQueryResults, and only then loaded into the local object; a rejected one is
' overwritten with that object's BuildString. The same pass copies the results and display modes,
' floors the two header lengths at zero and finally calls SetCaption, so each stored string ends
' either accepted by the grid's parser or rebuilt from the matching local style.
Option Strict Off
Option Explicit On

Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Collections.Generic
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SolutionDesign

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region "Protects"

#Region "Data Layer Properties"

#End Region

#Region "User Interface Layer Methods"

    Protected Overrides Sub ParseTableStyle()

        'Query Average Bottom Style
        If mvarIQueryTableStyle.QueryAverageBottomStyle = "" Then
            ' Comparing with "" in Visual Basic is also True when the property returns Nothing, so
            ' an unset value takes this branch too. The local style is left untouched and its
            ' current settings become the stored value.
            mvarIQueryTableStyle.QueryAverageBottomStyle = mvarQueryAverageBottomStyle.BuildString()
        Else
            ' Test first, then load: the local style is cleared only after the string is known to
            ' parse, so a bad stored string cannot wipe the style that the Else branch needs for
            ' its BuildString.
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageBottomStyle) Then
                ' Clear runs before ParseString so the loaded settings are not mixed with whatever
                ' the local style held before.
                mvarQueryAverageBottomStyle.Clear()
                ' The Boolean this ParseString returns is not checked; success was already
                ' established by the test parse on the temporary grid style.
                mvarQueryAverageBottomStyle.ParseString(mvarIQueryTableStyle.QueryAverageBottomStyle)
            Else
                ' Example: if QueryAverageBottomStyle holds text the grid's parser rejects,
                ' ParseTableStyleString returns False, mvarQueryAverageBottomStyle keeps its
                ' previous settings, and the stored property is replaced by that style's
                ' BuildString output, so the rejected text is discarded rather than kept.
                mvarIQueryTableStyle.QueryAverageBottomStyle = mvarQueryAverageBottomStyle.BuildString
            End If
        End If

        'Query Average Bottom Right Style
        If mvarIQueryTableStyle.QueryAverageRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryAverageRightBottomStyle = mvarQueryAverageRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageRightBottomStyle) Then
                mvarQueryAverageRightBottomStyle.Clear()
                mvarQueryAverageRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryAverageRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryAverageRightBottomStyle = mvarQueryAverageRightBottomStyle.BuildString
            End If
        End If
        'Query Average Right Style
        If mvarIQueryTableStyle.QueryAverageRightStyle = "" Then
            mvarIQueryTableStyle.QueryAverageRightStyle = mvarQueryAverageRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageRightStyle) Then
                mvarQueryAverageRightStyle.Clear()
                mvarQueryAverageRightStyle.ParseString(mvarIQueryTableStyle.QueryAverageRightStyle)
            Else
                mvarIQueryTableStyle.QueryAverageRightStyle = mvarQueryAverageRightStyle.BuildString
            End If
        End If

        'Query Difference Bottom Style
        If mvarIQueryTableStyle.QueryDifferenceBottomStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceBottomStyle = mvarQueryDifferenceBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceBottomStyle) Then
                mvarQueryDifferenceBottomStyle.Clear()
                mvarQueryDifferenceBottomStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceBottomStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceBottomStyle = mvarQueryDifferenceBottomStyle.BuildString
            End If
        End If

        'Query Difference Bottom Right Style
        If mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = mvarQueryDifferenceRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceRightBottomStyle) Then
                mvarQueryDifferenceRightBottomStyle.Clear()
                mvarQueryDifferenceRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = mvarQueryDifferenceRightBottomStyle.BuildString
            End If
        End If

        'Query Difference Right Style
        If mvarIQueryTableStyle.QueryDifferenceRightStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceRightStyle = mvarQueryDifferenceRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceRightStyle) Then
                mvarQueryDifferenceRightStyle.Clear()
                mvarQueryDifferenceRightStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceRightStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceRightStyle = mvarQueryDifferenceRightStyle.BuildString
            End If
        End If

        'Query Max Style
        If mvarIQueryTableStyle.QueryMaxStyle = "" Then
            ' Max and Min carry one style each, unlike the Average, Difference, Percent In Series,
            ' Percent In Set, Rank and Sums groups, which each have a Bottom, RightBottom and
            ' Right style.
            mvarIQueryTableStyle.QueryMaxStyle = mvarQueryMaxStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryMaxStyle) Then
                mvarQueryMaxStyle.Clear()
                mvarQueryMaxStyle.ParseString(mvarIQueryTableStyle.QueryMaxStyle)
            Else
                mvarIQueryTableStyle.QueryMaxStyle = mvarQueryMaxStyle.BuildString
            End If
        End If

        'Query Min Style
        If mvarIQueryTableStyle.QueryMinStyle = "" Then
            mvarIQueryTableStyle.QueryMinStyle = mvarQueryMinStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryMinStyle) Then
                mvarQueryMinStyle.Clear()
                mvarQueryMinStyle.ParseString(mvarIQueryTableStyle.QueryMinStyle)
            Else
                mvarIQueryTableStyle.QueryMinStyle = mvarQueryMinStyle.BuildString
            End If
        End If

        'Query Percent In Series Bottom Style
        If mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = "" Then
            ' BuildString is called here without parentheses; Visual Basic treats that the same as
            ' BuildString(), so this block behaves like the others.
            mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = mvarQueryPercentInSeriesBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle) Then
                mvarQueryPercentInSeriesBottomStyle.Clear()
                mvarQueryPercentInSeriesBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = mvarQueryPercentInSeriesBottomStyle.BuildString
            End If
        End If

        'Query Percent In Series Bottom Right Style
        If mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = mvarQueryPercentInSeriesRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle) Then
                mvarQueryPercentInSeriesRightBottomStyle.Clear()
                mvarQueryPercentInSeriesRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = mvarQueryPercentInSeriesRightBottomStyle.BuildString
            End If
        End If

        'Query Percent In Series Right Style
        If mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = mvarQueryPercentInSeriesRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesRightStyle) Then
                mvarQueryPercentInSeriesRightStyle.Clear()
                mvarQueryPercentInSeriesRightStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = mvarQueryPercentInSeriesRightStyle.BuildString
            End If
        End If

        'Query Percent Set Bottom Style
        If mvarIQueryTableStyle.QueryPercentInSetBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSetBottomStyle = mvarQueryPercentInSetBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSetBottomStyle) Then
                mvarQueryPercentInSetBottomStyle.Clear()
                mvarQueryPercentInSetBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSetBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSetBottomStyle = mvarQueryPercentInSetBottomStyle.BuildString
            End If
        End If

        'Query Percent Set Bottom Right Style
        If mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = mvarQueryPercentInSetRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle) Then
                mvarQueryPercentInSetRightBottomStyle.Clear()
                mvarQueryPercentInSetRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = mvarQueryPercentInSetRightBottomStyle.BuildString
            End If
        End If

        'Query Percent Set Right Style
        If mvarIQueryTableStyle.QueryPercentInSetRightStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSetRightStyle = mvarQueryPercentInSetRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSetRightStyle) Then
                mvarQueryPercentInSetRightStyle.Clear()
                mvarQueryPercentInSetRightStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSetRightStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSetRightStyle = mvarQueryPercentInSetRightStyle.BuildString
            End If
        End If

        'Query Rank Bottom Style
        If mvarIQueryTableStyle.QueryRankBottomStyle = "" Then
            mvarIQueryTableStyle.QueryRankBottomStyle = mvarQueryRankBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankBottomStyle) Then
                mvarQueryRankBottomStyle.Clear()
                mvarQueryRankBottomStyle.ParseString(mvarIQueryTableStyle.QueryRankBottomStyle)
            Else
                mvarIQueryTableStyle.QueryRankBottomStyle = mvarQueryRankBottomStyle.BuildString
            End If
        End If

        'Query Rank Bottom Right Style
        If mvarIQueryTableStyle.QueryRankRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryRankRightBottomStyle = mvarQueryRankRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankRightBottomStyle) Then
                mvarQueryRankRightBottomStyle.Clear()
                mvarQueryRankRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryRankRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryRankRightBottomStyle = mvarQueryRankRightBottomStyle.BuildString
            End If
        End If

        'Query Rank Right Style
        If mvarIQueryTableStyle.QueryRankRightStyle = "" Then
            mvarIQueryTableStyle.QueryRankRightStyle = mvarQueryRankRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankRightStyle) Then
                mvarQueryRankRightStyle.Clear()
                mvarQueryRankRightStyle.ParseString(mvarIQueryTableStyle.QueryRankRightStyle)
            Else
                mvarIQueryTableStyle.QueryRankRightStyle = mvarQueryRankRightStyle.BuildString
            End If
        End If

        'Query Sums Bottom Style
        If mvarIQueryTableStyle.QuerySumsBottomStyle = "" Then
            mvarIQueryTableStyle.QuerySumsBottomStyle = mvarQuerySumsBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsBottomStyle) Then
                mvarQuerySumsBottomStyle.Clear()
                mvarQuerySumsBottomStyle.ParseString(mvarIQueryTableStyle.QuerySumsBottomStyle)
            Else
                mvarIQueryTableStyle.QuerySumsBottomStyle = mvarQuerySumsBottomStyle.BuildString
            End If
        End If

        'Query Sums Bottom Right Style
        If mvarIQueryTableStyle.QuerySumsRightBottomStyle = "" Then
            mvarIQueryTableStyle.QuerySumsRightBottomStyle = mvarQuerySumsRightBottomStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsRightBottomStyle) Then
                mvarQuerySumsRightBottomStyle.Clear()
                mvarQuerySumsRightBottomStyle.ParseString(mvarIQueryTableStyle.QuerySumsRightBottomStyle)
            Else
                mvarIQueryTableStyle.QuerySumsRightBottomStyle = mvarQuerySumsRightBottomStyle.BuildString
            End If
        End If

        'Query Sums Right Style
        If mvarIQueryTableStyle.QuerySumsRightStyle = "" Then
            mvarIQueryTableStyle.QuerySumsRightStyle = mvarQuerySumsRightStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsRightStyle) Then
                mvarQuerySumsRightStyle.Clear()
                mvarQuerySumsRightStyle.ParseString(mvarIQueryTableStyle.QuerySumsRightStyle)
            Else
                mvarIQueryTableStyle.QuerySumsRightStyle = mvarQuerySumsRightStyle.BuildString
            End If
        End If

        'Query Table Column Header Style
        If mvarIQueryTableStyle.QueryTableColumnHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableColumnHeaderStyle = mvarQueryTableColumnHeaderStyle.BuildString()
        Else
            ' The column-header string counts as valid only if a CellStyle in GridQueryResults'
            ' own style collection can parse it.
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableColumnHeaderStyle) Then
                mvarQueryTableColumnHeaderStyle.Clear()
                mvarQueryTableColumnHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableColumnHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableColumnHeaderStyle = mvarQueryTableColumnHeaderStyle.BuildString
            End If
        End If

        'Query Table Data Style
        If mvarIQueryTableStyle.QueryTableDataStyle = "" Then
            mvarIQueryTableStyle.QueryTableDataStyle = mvarQueryTableDataStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableDataStyle) Then
                mvarQueryTableDataStyle.Clear()
                mvarQueryTableDataStyle.ParseString(mvarIQueryTableStyle.QueryTableDataStyle)
            Else
                mvarIQueryTableStyle.QueryTableDataStyle = mvarQueryTableDataStyle.BuildString
            End If
        End If

        'Query Table Extra Column Header Style
        If mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = "" Then
            ' The extra column and row header styles are reconciled separately from the main
            ' header styles; a rejected extra-header string changes only its own stored property.
            mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = mvarQueryTableExtraColumnHeaderStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle) Then
                mvarQueryTableExtraColumnHeaderStyle.Clear()
                mvarQueryTableExtraColumnHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = mvarQueryTableExtraColumnHeaderStyle.BuildString
            End If
        End If

        'Query Table Extra Row Header Style
        If mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = mvarQueryTableExtraRowHeaderStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle) Then
                mvarQueryTableExtraRowHeaderStyle.Clear()
                mvarQueryTableExtraRowHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = mvarQueryTableExtraRowHeaderStyle.BuildString
            End If
        End If

        'Query Table Empty Area Style
        If mvarIQueryTableStyle.QueryTableEmptyAreaStyle = "" Then
            mvarIQueryTableStyle.QueryTableEmptyAreaStyle = mvarQueryTableEmptyAreaStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableEmptyAreaStyle) Then
                mvarQueryTableEmptyAreaStyle.Clear()
                mvarQueryTableEmptyAreaStyle.ParseString(mvarIQueryTableStyle.QueryTableEmptyAreaStyle)
            Else
                mvarIQueryTableStyle.QueryTableEmptyAreaStyle = mvarQueryTableEmptyAreaStyle.BuildString
            End If
        End If

        'Query table results mode
        If mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.gridresModeUnknown Then
            ' An unknown stored results mode is replaced by gridresModeValue on the stored side
            ' only. mvarResultsMode is assigned only when the stored mode is already known, so in
            ' the unknown case it keeps whatever value it held.
            mvarIQueryTableStyle.QueryTableResultsMode = GridResultsModeEnum.gridresModeValue
        Else
            mvarResultsMode = mvarIQueryTableStyle.QueryTableResultsMode
        End If

        'Query display mode
        If mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.UnKnown Then
            ' Same rule as the results mode: an unknown stored display mode becomes Values on
            ' mvarIQueryDisplayMode, and mvarDisplayMode is copied only from a known mode.
            mvarIQueryDisplayMode.QueryDisplayMode = DisplayModeEnum.Values
        Else
            mvarDisplayMode = mvarIQueryDisplayMode.QueryDisplayMode
        End If

        'Query Table Row Header Style
        If mvarIQueryTableStyle.QueryTableRowHeaderStyle = "" Then
            ' Same validate-then-load rule as the other header styles, so an invalid stored
            ' row-header string is replaced by the local style's built string.
            mvarIQueryTableStyle.QueryTableRowHeaderStyle = mvarQueryTableRowHeaderStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableRowHeaderStyle) Then
                mvarQueryTableRowHeaderStyle.Clear()
                mvarQueryTableRowHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableRowHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableRowHeaderStyle = mvarQueryTableRowHeaderStyle.BuildString
            End If
        End If

        'Query Sub Total Style
        If mvarIQueryTableStyle.QuerySubtotalStyle = "" Then
            mvarIQueryTableStyle.QuerySubtotalStyle = mvarQuerySubTotalStyle.BuildString()
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySubtotalStyle) Then
                mvarQuerySubTotalStyle.Clear()
                mvarQuerySubTotalStyle.ParseString(mvarIQueryTableStyle.QuerySubtotalStyle)
            Else
                mvarIQueryTableStyle.QuerySubtotalStyle = mvarQuerySubTotalStyle.BuildString
            End If
        End If


        'Query row and column header length
        mvarQueryTableRowHeaderLength = mvarIQueryTableStyle.QueryTableRowHeaderLength
        ' The lengths are copied from the stored side, and the floor below is applied only to
        ' these local copies; a negative stored length stays negative on mvarIQueryTableStyle.
        mvarQueryTableColumnHeaderLength = mvarIQueryTableStyle.QueryTableColumnHeaderLength

        ' Example: a stored row-header length of -3 becomes 0 here, while 12 is kept as 12; there
        ' is no upper bound.
        If mvarQueryTableRowHeaderLength <= 0 Then
            mvarQueryTableRowHeaderLength = 0
        End If

        ' Same floor for the column-header length: zero and negative values both end as 0.
        If mvarQueryTableColumnHeaderLength <= 0 Then
            mvarQueryTableColumnHeaderLength = 0
        End If


        ' Called last, after every style, both modes and both lengths have been settled, so
        ' anything it reads from these fields already holds this pass's values.
        SetCaption()

    End Sub

    ''' <summary>
    ''' Test-parses a style string without touching any of the class's own style objects, by parsing
    ''' it into a temporary entry in GridQueryResults.Styles. Returns True only when that
    ''' CellStyle's ParseString reports success. A failed parse falls through to End Function and
    ''' returns the default False, and any exception is swallowed and also yields False.
    ''' </summary>
    Protected Overrides Function ParseTableStyleString(ByVal MyParseString As String) As Boolean
        ' Starts as Nothing so the Catch block can tell whether Add succeeded before trying to
        ' remove the entry.
        Dim MyStyle As CellStyle = Nothing
        Try
            MyStyle = GridQueryResults.Styles.Add("CheckStyle")
            ' Parsing into a grid-owned scratch CellStyle means a failed parse affects only that
            ' scratch entry, not the style that will later be loaded.
            Dim Parsed As Boolean = MyStyle.ParseString(MyParseString)
            ' The temporary entry is always removed. The name is then free for the next call,
            ' which checks the next style string.
            GridQueryResults.Styles.Remove(MyStyle)
            If Parsed Then Return True
        Catch Ex As Exception
            ' If Add itself threw, MyStyle is still Nothing and there is nothing to remove; if the
            ' exception came after Add, the scratch entry is removed here so the name is not left
            ' in use.
            If Not (MyStyle Is Nothing) Then
                GridQueryResults.Styles.Remove(MyStyle)
            End If
        End Try
    End Function

#End Region

#End Region


End Class
End Namespace
