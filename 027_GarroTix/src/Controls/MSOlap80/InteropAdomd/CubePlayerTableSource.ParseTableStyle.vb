' Keeps a set of saved style strings and a live set of grid CellStyle fields in step, and loads
' the table's results mode, display mode and header lengths from saved settings. ParseTableStyle
' works through each saved style string in turn. Before it touches any live style, it calls
' ParseTableStyleString to trial-parse the text on a temporary style added to
' GridQueryResults.Styles. The state it shares is mvarIQueryTableStyle, mvarIQueryDisplayMode, the
' CellStyle fields and the grid's Styles collection. GridQueryResults must exist before
' ParseTableStyle runs, because each trial parse adds to and removes from its Styles collection.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel.DesignerCategoryAttribute
Imports System.CodeDom.Compiler.GeneratedCodeAttribute
Imports C1.Win.C1FlexGrid

Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
Implements Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Brings each saved style string in mvarIQueryTableStyle into line with its matching CellStyle
    ''' field. An empty string gets the field's current BuildString. A string that passes
    ''' ParseTableStyleString replaces the field. Any other string is overwritten by the field.
    ''' mvarIQueryTableStyle, mvarIQueryDisplayMode and every CellStyle field are used without a
    ''' check, so all must be set before the call. Afterwards each saved style string holds either
    ''' its own validated value or the field's BuildString.
    ''' </summary>
    Protected Overridable Sub ParseTableStyle()

        'table properties
        If mvarIQueryTableStyle.QueryAverageBottomStyle = "" Then
            ' In Visual Basic a Nothing string also compares equal to "", so an unset property
            ' takes this branch too. Writing the current style back means the next save holds the
            ' style actually in use.
            mvarIQueryTableStyle.QueryAverageBottomStyle = mvarQueryAverageBottomStyle.BuildString
        Else
            ' The string is trial-parsed on a throwaway style first, so a bad string never reaches
            ' the live style. Clearing the live style and then failing to parse would leave it
            ' empty or half filled.
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageBottomStyle) Then
                ' Clear drops the default attributes, so the style ends up with only what the
                ' saved string names. Without it, defaults the string does not mention would
                ' survive alongside it.
                mvarQueryAverageBottomStyle.Clear()
                ' The string parsed here is the same text that just passed the trial parse, and
                ' the same library parser judges both. The saved property is not rewritten in this
                ' branch, so it keeps its text exactly as stored rather than taking the
                ' BuildString form.
                mvarQueryAverageBottomStyle.ParseString(mvarIQueryTableStyle.QueryAverageBottomStyle)
            Else
                ' An unparsable saved value is replaced rather than kept, so it is not tried again
                ' on the next load.
                mvarIQueryTableStyle.QueryAverageBottomStyle = mvarQueryAverageBottomStyle.BuildString
            End If
        End If

        ' Every block from here down follows the same empty, valid or invalid rule. A new style
        ' needs its own CellStyle field, its own string property and its own copy of the block.
        If mvarIQueryTableStyle.QueryAverageRightBottomStyle = "" Then
            ' A bad string in one property does not stop the other blocks or change their outcome.
            ' Each branch writes only its own CellStyle field or its own saved property.
            mvarIQueryTableStyle.QueryAverageRightBottomStyle = mvarQueryAverageRightBottomStyle.BuildString
        Else
            ' Each call adds a style to the grid and removes it again. The method makes one such
            ' call for every non-empty string, which is up to 27 temporary styles for one run.
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageRightBottomStyle) Then
                ' Clear runs only after the trial parse has succeeded. A string that fails the
                ' trial therefore leaves this field exactly as it was before the call.
                mvarQueryAverageRightBottomStyle.Clear()
                mvarQueryAverageRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryAverageRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryAverageRightBottomStyle = mvarQueryAverageRightBottomStyle.BuildString
            End If

        End If
        If mvarIQueryTableStyle.QueryAverageRightStyle = "" Then
            mvarIQueryTableStyle.QueryAverageRightStyle = mvarQueryAverageRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryAverageRightStyle) Then
                mvarQueryAverageRightStyle.Clear()
                mvarQueryAverageRightStyle.ParseString(mvarIQueryTableStyle.QueryAverageRightStyle)
            Else
                mvarIQueryTableStyle.QueryAverageRightStyle = mvarQueryAverageRightStyle.BuildString
            End If
        End If


        ' ParseTableStyle has no Try of its own. An exception from BuildString, Clear or
        ' ParseString on a live style ends the method, with the earlier blocks already applied and
        ' the later blocks, the modes and the lengths left untouched.
        If mvarIQueryTableStyle.QueryDifferenceBottomStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceBottomStyle = mvarQueryDifferenceBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceBottomStyle) Then
                mvarQueryDifferenceBottomStyle.Clear()
                mvarQueryDifferenceBottomStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceBottomStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceBottomStyle = mvarQueryDifferenceBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = mvarQueryDifferenceRightBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceRightBottomStyle) Then
                mvarQueryDifferenceRightBottomStyle.Clear()
                mvarQueryDifferenceRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = mvarQueryDifferenceRightBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryDifferenceRightStyle = "" Then
            mvarIQueryTableStyle.QueryDifferenceRightStyle = mvarQueryDifferenceRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryDifferenceRightStyle) Then
                mvarQueryDifferenceRightStyle.Clear()
                mvarQueryDifferenceRightStyle.ParseString(mvarIQueryTableStyle.QueryDifferenceRightStyle)
            Else
                mvarIQueryTableStyle.QueryDifferenceRightStyle = mvarQueryDifferenceRightStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QuerySubtotalStyle = "" Then
            ' The saved QuerySubtotalStyle string is paired with the mvarQuerySubTotalStyle field
            ' by name only. When a block is copied or edited, the property and the field must be
            ' changed together. Nothing checks that a block reads one style's string and writes
            ' the same style's field.
            mvarIQueryTableStyle.QuerySubtotalStyle = mvarQuerySubTotalStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySubtotalStyle) Then
                mvarQuerySubTotalStyle.Clear()
                mvarQuerySubTotalStyle.ParseString(mvarIQueryTableStyle.QuerySubtotalStyle)
            Else
                mvarIQueryTableStyle.QuerySubtotalStyle = mvarQuerySubTotalStyle.BuildString
            End If
        End If

        ' For example, an empty saved QueryMaxStyle ends with the property holding
        ' mvarQueryMaxStyle.BuildString and the field unchanged. A string that passes the trial
        ' parse leaves the property text as it was and rebuilds the field from it.
        If mvarIQueryTableStyle.QueryMaxStyle = "" Then
            mvarIQueryTableStyle.QueryMaxStyle = mvarQueryMaxStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryMaxStyle) Then
                mvarQueryMaxStyle.Clear()
                mvarQueryMaxStyle.ParseString(mvarIQueryTableStyle.QueryMaxStyle)
            Else
                mvarIQueryTableStyle.QueryMaxStyle = mvarQueryMaxStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryMinStyle = "" Then
            mvarIQueryTableStyle.QueryMinStyle = mvarQueryMinStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryMinStyle) Then
                mvarQueryMinStyle.Clear()
                mvarQueryMinStyle.ParseString(mvarIQueryTableStyle.QueryMinStyle)
            Else
                mvarIQueryTableStyle.QueryMinStyle = mvarQueryMinStyle.BuildString
            End If
        End If
        ' A string made only of spaces is not equal to "", so it takes the trial-parse path rather
        ' than the empty branch. The library's ParseString then decides whether it is kept or
        ' replaced.
        If mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = mvarQueryPercentInSeriesBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle) Then
                mvarQueryPercentInSeriesBottomStyle.Clear()
                mvarQueryPercentInSeriesBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = mvarQueryPercentInSeriesBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = mvarQueryPercentInSeriesRightBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle) Then
                mvarQueryPercentInSeriesRightBottomStyle.Clear()
                mvarQueryPercentInSeriesRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = mvarQueryPercentInSeriesRightBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = mvarQueryPercentInSeriesRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSeriesRightStyle) Then
                mvarQueryPercentInSeriesRightStyle.Clear()
                mvarQueryPercentInSeriesRightStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = mvarQueryPercentInSeriesRightStyle.BuildString
            End If
        End If

        ' The trial parse runs on a fresh style, not on a copy of this field. A string is judged
        ' on its own, whatever the field currently holds.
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
        If mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = mvarQueryPercentInSetRightBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle) Then
                mvarQueryPercentInSetRightBottomStyle.Clear()
                mvarQueryPercentInSetRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = mvarQueryPercentInSetRightBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryPercentInSetRightStyle = "" Then
            mvarIQueryTableStyle.QueryPercentInSetRightStyle = mvarQueryPercentInSetRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryPercentInSetRightStyle) Then
                mvarQueryPercentInSetRightStyle.Clear()
                mvarQueryPercentInSetRightStyle.ParseString(mvarIQueryTableStyle.QueryPercentInSetRightStyle)
            Else
                mvarIQueryTableStyle.QueryPercentInSetRightStyle = mvarQueryPercentInSetRightStyle.BuildString
            End If
        End If

        ' The blocks have no order dependency among themselves, since no block reads another
        ' style's field or property. Reordering them does not change the result.
        If mvarIQueryTableStyle.QueryRankBottomStyle = "" Then
            mvarIQueryTableStyle.QueryRankBottomStyle = mvarQueryRankBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankBottomStyle) Then
                mvarQueryRankBottomStyle.Clear()
                mvarQueryRankBottomStyle.ParseString(mvarIQueryTableStyle.QueryRankBottomStyle)
            Else
                mvarIQueryTableStyle.QueryRankBottomStyle = mvarQueryRankBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryRankRightBottomStyle = "" Then
            mvarIQueryTableStyle.QueryRankRightBottomStyle = mvarQueryRankRightBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankRightBottomStyle) Then
                mvarQueryRankRightBottomStyle.Clear()
                mvarQueryRankRightBottomStyle.ParseString(mvarIQueryTableStyle.QueryRankRightBottomStyle)
            Else
                mvarIQueryTableStyle.QueryRankRightBottomStyle = mvarQueryRankRightBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QueryRankRightStyle = "" Then
            mvarIQueryTableStyle.QueryRankRightStyle = mvarQueryRankRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryRankRightStyle) Then
                mvarQueryRankRightStyle.Clear()
                mvarQueryRankRightStyle.ParseString(mvarIQueryTableStyle.QueryRankRightStyle)
            Else
                mvarIQueryTableStyle.QueryRankRightStyle = mvarQueryRankRightStyle.BuildString
            End If
        End If

        If mvarIQueryTableStyle.QuerySumsBottomStyle = "" Then
            mvarIQueryTableStyle.QuerySumsBottomStyle = mvarQuerySumsBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsBottomStyle) Then
                mvarQuerySumsBottomStyle.Clear()
                mvarQuerySumsBottomStyle.ParseString(mvarIQueryTableStyle.QuerySumsBottomStyle)
            Else
                mvarIQueryTableStyle.QuerySumsBottomStyle = mvarQuerySumsBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QuerySumsRightBottomStyle = "" Then
            mvarIQueryTableStyle.QuerySumsRightBottomStyle = mvarQuerySumsRightBottomStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsRightBottomStyle) Then
                mvarQuerySumsRightBottomStyle.Clear()
                mvarQuerySumsRightBottomStyle.ParseString(mvarIQueryTableStyle.QuerySumsRightBottomStyle)
            Else
                mvarIQueryTableStyle.QuerySumsRightBottomStyle = mvarQuerySumsRightBottomStyle.BuildString
            End If
        End If
        If mvarIQueryTableStyle.QuerySumsRightStyle = "" Then
            mvarIQueryTableStyle.QuerySumsRightStyle = mvarQuerySumsRightStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QuerySumsRightStyle) Then
                mvarQuerySumsRightStyle.Clear()
                mvarQuerySumsRightStyle.ParseString(mvarIQueryTableStyle.QuerySumsRightStyle)
            Else
                mvarIQueryTableStyle.QuerySumsRightStyle = mvarQuerySumsRightStyle.BuildString
            End If
        End If

        ' Each branch mutates exactly one side. The empty branch and the invalid branch write the
        ' saved property. The valid branch writes the live field.
        If mvarIQueryTableStyle.QueryTableColumnHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableColumnHeaderStyle = mvarQueryTableColumnHeaderStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableColumnHeaderStyle) Then
                mvarQueryTableColumnHeaderStyle.Clear()
                mvarQueryTableColumnHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableColumnHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableColumnHeaderStyle = mvarQueryTableColumnHeaderStyle.BuildString
            End If
        End If

        If mvarIQueryTableStyle.QueryTableDataStyle = "" Then
            mvarIQueryTableStyle.QueryTableDataStyle = mvarQueryTableDataStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableDataStyle) Then
                mvarQueryTableDataStyle.Clear()
                mvarQueryTableDataStyle.ParseString(mvarIQueryTableStyle.QueryTableDataStyle)
            Else
                mvarIQueryTableStyle.QueryTableDataStyle = mvarQueryTableDataStyle.BuildString
            End If
        End If

        If mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = mvarQueryTableExtraColumnHeaderStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle) Then
                mvarQueryTableExtraColumnHeaderStyle.Clear()
                mvarQueryTableExtraColumnHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = mvarQueryTableExtraColumnHeaderStyle.BuildString
            End If
        End If

        If mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = mvarQueryTableExtraRowHeaderStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle) Then
                mvarQueryTableExtraRowHeaderStyle.Clear()
                mvarQueryTableExtraRowHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = mvarQueryTableExtraRowHeaderStyle.BuildString
            End If
        End If

        ' This is the last style block before the mode settings. The row header style block after
        ' them follows the same rule.
        If mvarIQueryTableStyle.QueryTableEmptyAreaStyle = "" Then
            mvarIQueryTableStyle.QueryTableEmptyAreaStyle = mvarQueryTableEmptyAreaStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableEmptyAreaStyle) Then
                mvarQueryTableEmptyAreaStyle.Clear()
                mvarQueryTableEmptyAreaStyle.ParseString(mvarIQueryTableStyle.QueryTableEmptyAreaStyle)
            Else
                mvarIQueryTableStyle.QueryTableEmptyAreaStyle = mvarQueryTableEmptyAreaStyle.BuildString
            End If

        End If


        ' Zero counts as unset, and the saved setting is then given Times. mvarResultsMode is only
        ' copied from a nonzero saved value, so in this branch the field keeps whatever it already
        ' held.
        If mvarIQueryTableStyle.QueryTableResultsMode = 0 Then
            ' Suppose Times is nonzero. A first call with a saved 0 writes Times here and leaves
            ' mvarResultsMode as it was. A second call then finds a nonzero value and copies Times
            ' into mvarResultsMode. So the field can change between the first and second call.
            mvarIQueryTableStyle.QueryTableResultsMode = Connectors.MSOlap80.AdomdInterop.QueryContext.GridResultsModeEnum.Times
        Else
            ' Only this branch changes mvarResultsMode. A field that must hold a set value needs
            ' either a nonzero saved value or an earlier assignment.
            mvarResultsMode = mvarIQueryTableStyle.QueryTableResultsMode
        End If
        ' Same rule as the results mode: zero stores Current_Level in the saved setting, and
        ' mvarDisplayMode is only copied from a nonzero saved value.
        If mvarIQueryDisplayMode.QueryDisplayMode = 0 Then
            ' As with the results mode, if Current_Level is nonzero, a saved 0 is replaced here
            ' and mvarDisplayMode only picks it up on a later call.
            mvarIQueryDisplayMode.QueryDisplayMode = Connectors.MSOlap80.AdomdInterop.QueryContext.DisplayModeEnum.Current_Level
        Else
            ' The display mode comes from mvarIQueryDisplayMode, a separate object from
            ' mvarIQueryTableStyle. It is read and written independently of the table style
            ' settings.
            mvarDisplayMode = mvarIQueryDisplayMode.QueryDisplayMode
        End If
        ' Nothing in the mode code reads or writes a style, so this block sitting after the modes
        ' has no effect on its result.
        If mvarIQueryTableStyle.QueryTableRowHeaderStyle = "" Then
            mvarIQueryTableStyle.QueryTableRowHeaderStyle = mvarQueryTableRowHeaderStyle.BuildString
        Else
            If ParseTableStyleString(mvarIQueryTableStyle.QueryTableRowHeaderStyle) Then
                mvarQueryTableRowHeaderStyle.Clear()
                ' As in every valid branch, the field is cleared and rebuilt from the saved text.
                ' Any attribute set on mvarQueryTableRowHeaderStyle before the call is lost unless
                ' the saved string names it.
                mvarQueryTableRowHeaderStyle.ParseString(mvarIQueryTableStyle.QueryTableRowHeaderStyle)
            Else
                mvarIQueryTableStyle.QueryTableRowHeaderStyle = mvarQueryTableRowHeaderStyle.BuildString
            End If
        End If

        ' The lengths are copied before clamping, so the saved settings keep their original values
        ' even when the fields are set to 0.
        mvarQueryTableRowHeaderLength = mvarIQueryTableStyle.QueryTableRowHeaderLength
        ' The clamps below test only the two fields. The saved QueryTableRowHeaderLength and
        ' QueryTableColumnHeaderLength are never written by this method.
        mvarQueryTableColumnHeaderLength = mvarIQueryTableStyle.QueryTableColumnHeaderLength


        ' Negative lengths become 0. For example, a saved -3 gives 0 while 12 stays 12, and 0 is
        ' left at 0.
        If mvarQueryTableRowHeaderLength <= 0 Then
            ' The saved value is not written back. A saved -3 stays -3 in the settings while the
            ' field holds 0, and every later call clamps it again.
            mvarQueryTableRowHeaderLength = 0
        End If
        If mvarQueryTableColumnHeaderLength <= 0 Then
            ' For example, a saved column header length of -1 gives a field of 0, and a saved 8
            ' keeps 8. The result does not depend on the row header length.
            mvarQueryTableColumnHeaderLength = 0

        End If

    End Sub

    ''' <summary>
    ''' Returns True only when a new style in GridQueryResults.Styles accepts the string through
    ''' ParseString. If GridQueryResults is Nothing, the exception is caught and False is returned.
    ''' Every non-empty saved string would then count as invalid and be overwritten with its field's
    ''' BuildString.
    ''' </summary>
    Protected Overridable Function ParseTableStyleString(ByVal MyParseString As String) As Boolean

        ' Starts as Nothing so the Catch can tell whether the temporary style was created before
        ' the failure.
        Dim myBooleanStyle As CellStyle = Nothing
        ' Add, ParseString and Remove all sit inside one Try. A failure at any of the three steps
        ' ends in the same False result.
        Try
            myBooleanStyle = Me.GridQueryResults.Styles.Add("CheckStyle")
            ' Running the library's own parser on a real style makes the trial judge a string by
            ' the same rules that the live ParseString call in ParseTableStyle applies afterwards.
            Dim result As Boolean = myBooleanStyle.ParseString(MyParseString)
            ' Removal happens before the result is examined. A True result and a False result
            ' therefore both leave the grid's Styles collection as it was before the call.
            Me.GridQueryResults.Styles.Remove(myBooleanStyle)
            ' The function's return value defaults to False, so only this branch yields True.
            If result Then
                ' Assigning to the function name sets the return value without leaving. Execution
                ' runs on to End Function, and any other outcome keeps the default False.
                ParseTableStyleString = True
            End If
        Catch ex As Exception
            ' Any exception from Add, ParseString or Remove is swallowed and the function returns
            ' False. The temporary style is removed only if Add got as far as creating it.
            If Not myBooleanStyle Is Nothing Then Me.GridQueryResults.Styles.Remove(myBooleanStyle)
        End Try

    End Function

End Class

End Namespace
