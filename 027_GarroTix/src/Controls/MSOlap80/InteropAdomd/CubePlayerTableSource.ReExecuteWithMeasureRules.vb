' Re-runs the table's current cube query after its measure exception rules change, rebuilding the
' measure list and its grid styles first. The MDX comes from the argument or, failing that, from
' the current result's SourceMdx. With IsRexecute set and measures present, the method takes one
' of two paths. Given ReExeMeasures, it drops the old per-measure styles and rules and
' re-registers rule strings built from each measure's colours. Given none, it rebuilds the
' measures and their C1FlexGrid styles from the exceptions stored on the HistriSad history entry.
' Either way, it then sets up a fresh internal history entry and passes the MDX to
' ExecuteInternalQuery.
Imports System
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Windows.Forms

Imports GarroTix.Orion
Imports GarroTix.Orion.Core


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports C1.Win.C1FlexGrid


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle



    ''' <summary>
    ''' IsRexecute gates all measure rebuilding, and ReExeMeasures chooses between the two rebuild
    ''' paths. IDT only feeds the unique name of the history entry made at the end, and HistriSad
    ''' supplies both the stored exceptions for the second path and the entry's name and parent.
    ''' </summary>
    Public Overloads Sub OnReExecuteMeasures2(Optional ByVal MyMdxCommand As String = "", Optional ByVal IsRexecute As Boolean = False, Optional ByVal ReExeMeasures As QueryMeasures = Nothing, Optional ByVal IDT As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.None, Optional ByVal HistriSad As QueryHistory = Nothing, Optional ByVal Qex As QueryExceptions = Nothing, Optional ByVal DBPanelHistory As QueryHistory = Nothing)

        Dim MySqlCommand As String = ""

        ' A Nothing or empty argument falls back to the stored SourceMdx. If that is also empty or
        ' there is no result, the method does nothing at all: no styles are touched, no history
        ' entry is made and no query runs.
        If MyMdxCommand IsNot Nothing Then
            If MyMdxCommand <> "" Then
                MySqlCommand = MyMdxCommand
            End If
        End If
        If MySqlCommand = "" Then
            If QueryTableResult IsNot Nothing Then
                MySqlCommand = QueryTableResult.SourceMdx
            End If
        End If

        If MySqlCommand <> "" Then
            ' Any exception thrown while rebuilding measures lands in the outer Catch and is
            ' dropped, so control still reaches the history entry and the query run. The Exit Sub
            ' paths further down end the method before either happens.
            Try
                If IsRexecute Then
                    ' Rebuilding happens only when the current result already has at least one
                    ' measure. A result with an empty or Nothing measure list goes straight to
                    ' re-execution with its styles and rules untouched.
                    If QueryTableResult.QueryMeasures IsNot Nothing Then
                        If QueryTableResult.QueryMeasures.Count > 0 Then
                            If ReExeMeasures IsNot Nothing Then
                                Dim igk As Integer
                                igk = 0

                                ' Styles are removed before the measures are cleared because each
                                ' style name is built from a measure caption. A measure captioned
                                ' "Sales" owns "Sales_MAXIMUM" and "Sales_MINIMUM", and once the
                                ' measure is gone its caption can no longer be looked up.
                                For igk = 0 To mvarQueryTableResult.QueryMeasures.Count - 1

                                    If Not GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures(igk).MeasureCaption + "_MAXIMUM") Is Nothing Then
                                        GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures(igk).MeasureCaption + "_MAXIMUM")
                                    End If
                                    If Not GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures(igk).MeasureCaption + "_MINIMUM") Is Nothing Then
                                        GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures(igk).MeasureCaption + "_MINIMUM")
                                    End If
                                Next

                                ' Removing from the last index down means RemoveAt never shifts an
                                ' item that is still to be visited. For three measures the indices
                                ' go 2, 1, 0 and the list ends empty.
                                igk = QueryTableResult.QueryMeasures.Count - 1

                                While igk >= 0

                                    QueryTableResult.QueryMeasures.RemoveAt(igk)

                                    igk = igk - 1

                                End While

                                ' Rules registered on the table style for the previous measure set
                                ' are cleared before the new ones are added, so no earlier rules
                                ' remain alongside them.
                                If mvarIQueryTableStyle.QueryExceptions IsNot Nothing Then
                                    mvarIQueryTableStyle.RemoveExceptions(True)
                                End If

                                Dim SQLExceptions2 As New QueryExceptions
                                Dim QM As QueryMeasure

                                ' Every measure in ReExeMeasures is added back, whether or not it
                                ' has a rule. The measure list therefore becomes exactly the given
                                ' collection, in its order.
                                For Each QM In ReExeMeasures

                                    Dim AA As Integer = 0

                                    If QueryTableResult.IsExceptionDefined Then
                                        Dim I23 As Integer = 0
                                    End If

                                    If True Then

                                        If QM.IsExceptionDefined Then

                                            Dim Srule1 As String = ""
                                            Dim SRule2 As String = ""

                                            Dim SColor1 As String = ""
                                            Dim SColor2 As String = ""
                                            Dim LColor1 As String = ""
                                            Dim LColor2 As String = ""

                                            ' Color.ToString prints an unnamed colour as "Color
                                            ' [A=255, R=200, G=30, B=10]". Stripping the wrapper
                                            ' and the channel labels leaves "255, 200, 30, 10",
                                            ' and parts 1 to 3 give " 200,  30,  10", so alpha is
                                            ' dropped. A string that begins with "A=" but does not
                                            ' split into four parts falls back to white. The same
                                            ' steps repeat for the three colours below.
                                            SColor1 = QM.MaximumForeColor.ToString

                                            SColor1 = Replace(SColor1, "Color ", "")
                                            SColor1 = Replace(SColor1, "]", "")
                                            SColor1 = Replace(SColor1, "[", "")

                                            If SColor1.StartsWith("A=") Then

                                                SColor1 = Replace(SColor1, "A=", "")
                                                SColor1 = Replace(SColor1, "R=", "")
                                                SColor1 = Replace(SColor1, "G=", "")
                                                SColor1 = Replace(SColor1, "B=", "")

                                                Dim SArray As String() = Split(SColor1, ",")

                                                If SArray.Length > 3 Then
                                                    SColor1 = SArray(1).ToString + ", " + SArray(2) + ", " + SArray(3)
                                                Else
                                                    SColor1 = "255,255,255"
                                                End If
                                            End If

                                            SColor2 = QM.MaximumBackColor.ToString

                                            SColor2 = Replace(SColor2, "Color ", "")
                                            SColor2 = Replace(SColor2, "]", "")
                                            SColor2 = Replace(SColor2, "[", "")

                                            If SColor2.StartsWith("A=") Then
                                                SColor2 = Replace(SColor2, "A=", "")
                                                SColor2 = Replace(SColor2, "R=", "")
                                                SColor2 = Replace(SColor2, "G=", "")
                                                SColor2 = Replace(SColor2, "B=", "")

                                                Dim SArray3 As String() = Split(SColor2, ",")

                                                If SArray3.Length > 3 Then
                                                    SColor2 = SArray3(1).ToString + ", " + SArray3(2) + ", " + SArray3(3)
                                                Else
                                                    SColor2 = "255,255,255"
                                                End If

                                            End If

                                            LColor1 = QM.MinimumForeColor.ToString
                                            LColor1 = Replace(LColor1, "Color ", "")
                                            LColor1 = Replace(LColor1, "]", "")
                                            LColor1 = Replace(LColor1, "[", "")

                                            If LColor1.StartsWith("A=") Then

                                                LColor1 = Replace(LColor1, "A=", "")
                                                LColor1 = Replace(LColor1, "R=", "")
                                                LColor1 = Replace(LColor1, "G=", "")
                                                LColor1 = Replace(LColor1, "B=", "")

                                                Dim SArray5 As String() = Split(LColor1, ",")

                                                If SArray5.Length > 3 Then
                                                    LColor1 = SArray5(1).ToString + ", " + SArray5(2) + ", " + SArray5(3)
                                                Else
                                                    LColor1 = "255,255,255"
                                                End If

                                            End If

                                            LColor2 = QM.MinimumBackColor.ToString

                                            LColor2 = Replace(LColor2, "Color ", "")
                                            LColor2 = Replace(LColor2, "]", "")
                                            LColor2 = Replace(LColor2, "[", "")

                                            If LColor2.StartsWith("A=") Then
                                                LColor2 = Replace(LColor2, "A=", "")
                                                LColor2 = Replace(LColor2, "R=", "")
                                                LColor2 = Replace(LColor2, "G=", "")
                                                LColor2 = Replace(LColor2, "B=", "")

                                                Dim SArray6 As String() = Split(LColor2, ",")

                                                If SArray6.Length > 3 Then
                                                    LColor2 = SArray6(1).ToString + ", " + SArray6(2) + ", " + SArray6(3)
                                                Else
                                                    LColor2 = "255,255,255"
                                                End If
                                            End If

                                            ' Srule1 is built from the maximum colours and SRule2
                                            ' from the minimum colours, each as a C1FlexGrid style
                                            ' string. A named colour such as Color.Red prints as
                                            ' "Color [Red]" and is reduced to "Red", which is not
                                            ' "A=" form, so it goes in as "BackColor:Red".
                                            Srule1 = "Font:Tahoma, 11world;BackColor:" + SColor2 + ";ForeColor:" + SColor1 + ";TextAlign:RightCenter;"
                                            SRule2 = "Font:Tahoma, 11world;BackColor:" + LColor2 + ";ForeColor:" + LColor1 + ";TextAlign:RightCenter;"

                                            ' The measure's own bounds are passed back through
                                            ' ResetExceptionsMeasure before the measure is
                                            ' registered with its two rule strings on the table
                                            ' style.
                                            QM.ResetExceptionsMeasure(QM.MaximumValue, QM.MinimumValue, True, True, "", "")
                                            AA = AA + 1
                                            mvarIQueryTableStyle.AddExceptionMember(QM, Srule1, SRule2, (AA = 0), True, "")
                                            If QueryTableResult.IsExceptionDefined Then
                                                Dim I23 As Integer = 0
                                            End If

                                            ' The caption goes to ItemName and MeasureName to
                                            ' ItemUniqueName. This is the same pairing the other
                                            ' path reads back when it turns stored exceptions into
                                            ' measures.
                                            SQLExceptions2.Add(New QueryException With {.MinStyle = SRule2, .MaxStyle = Srule1, .MaxValue = QM.MaximumValue, .MinValue = QM.MinimumValue, .ExcludeEmptyCells = QM.ExcludeEmptyCells, .ItemName = QM.MeasureCaption, .ItemUniqueName = QM.MeasureName})

                                        End If
                                        ' The exception flag is cleared on each measure before it
                                        ' joins the list. ResetExceptions is then called once,
                                        ' after all the measures are in.
                                        If QM.IsExceptionDefined Then
                                            QM.IsExceptionDefined = False
                                        End If
                                        QueryTableResult.QueryMeasures.Add(QM)

                                    End If

                                Next

                                ResetExceptions()
                                If True Then
                                End If

                            Else

                                ' This path reads HistriSad.QueryExceptions, so HistriSad must be
                                ' set here. If it is Nothing, the loop throws after the measure
                                ' list has been emptied, and the outer Catch lets the query run
                                ' with no measures rebuilt.
                                If QueryTableResult.QueryMeasures.Count > 0 Then

                                    Dim L As Integer = 0

                                    For L = 0 To mvarQueryTableResult.QueryMeasures.Count - 1

                                        If Not GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures(L).MeasureCaption + "_MAXIMUM") Is Nothing Then
                                            GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures(L).MeasureCaption + "_MAXIMUM")
                                        End If
                                        If Not GridQueryResults.Styles(mvarQueryTableResult.QueryMeasures(L).MeasureCaption + "_MINIMUM") Is Nothing Then
                                            GridQueryResults.Styles.Remove(mvarQueryTableResult.QueryMeasures(L).MeasureCaption + "_MINIMUM")
                                        End If
                                    Next

                                    L = QueryTableResult.QueryMeasures.Count - 1

                                    While L >= 0
                                        QueryTableResult.QueryMeasures.RemoveAt(L)
                                        L = L - 1
                                    End While

                                    Dim SE As Integer = 0

                                    ' Each stored exception becomes a new measure that carries
                                    ' only a name, a caption, the exception flag, the empty-cell
                                    ' setting and the two bounds. Its colours come later, from the
                                    ' parsed styles.
                                    For Each SSQ As QueryException In HistriSad.QueryExceptions

                                        Dim N1 As New QueryMeasure
                                        N1.MeasureName = SSQ.ItemUniqueName
                                        N1.MeasureCaption = SSQ.ItemName
                                        N1.IsExceptionDefined = True
                                        N1.ExcludeEmptyCells = SSQ.ExcludeEmptyCells
                                        ' If assigning a bound fails, the error is ignored and the
                                        ' measure keeps its default bounds. The measure is still
                                        ' added and styled.
                                        Try
                                            N1.MaximumValue = SSQ.MaxValue
                                            N1.MinimumValue = SSQ.MinValue
                                        Catch ex2 As Exception
                                        End Try

                                        QueryTableResult.QueryMeasures.Add(N1)
                                        SE = SE + 1

                                        ' After N1 is added, the whole list is searched for the
                                        ' first measure whose MeasureName equals the exception's
                                        ' unique name. That is N1 unless an earlier stored
                                        ' exception produced a measure with the same name, in
                                        ' which case that earlier measure gets the styles. Exit
                                        ' For stops at the first match.
                                        For Each QMes As QueryMeasure In mvarQueryTableResult.QueryMeasures

                                            Dim AlternateRule As String = ""
                                            Dim parentRule As String = ""

                                            Dim StlA As C1.Win.C1FlexGrid.CellStyle = Nothing
                                            Dim StlP As C1.Win.C1FlexGrid.CellStyle = Nothing


                                            If QMes.MeasureName.Equals(SSQ.ItemUniqueName) Then


                                                QMes.ExcludeEmptyCells = SSQ.ExcludeEmptyCells

                                                Try

                                                    StlA = GridQueryResults.Styles.Add(QMes.MeasureCaption + "_MAXIMUM")
                                                    ' If ParseString rejects the stored rule, the method
                                                    ' ends here and the query is not re-run. The style
                                                    ' that was just added stays in the grid.
                                                    If Not StlA.ParseString(SSQ.MaxStyle) Then
                                                        Exit Sub
                                                    End If

                                                Catch ex As Exception
                                                    ' The half-built style is removed only when an
                                                    ' exception is thrown. Exit Sub then ends the method
                                                    ' before the history entry and the query run.
                                                    If Not StlA Is Nothing Then
                                                        GridQueryResults.Styles.Remove(StlA)
                                                    End If
                                                    Exit Sub
                                                End Try

                                                Try

                                                    StlP = GridQueryResults.Styles.Add(QMes.MeasureCaption + "_MINIMUM")
                                                    If Not StlP.ParseString(SSQ.MinStyle) Then
                                                        Exit Sub
                                                    End If
                                                    If True Then
                                                        parentRule = SSQ.MaxStyle
                                                        AlternateRule = SSQ.MinStyle
                                                        ' For the rule format built above, part 1 is the
                                                        ' BackColor entry. An RGB rule gives "BackColor:
                                                        ' 200,  30,  10", which splits on commas into three
                                                        ' parts and keeps its prefix. A named rule gives
                                                        ' "BackColor:Red", which is one part, so the prefix
                                                        ' is stripped and leaves "Red".
                                                        Dim SArr1 As String() = Split(parentRule, ";")
                                                        Dim SArr2 As String() = Split(AlternateRule, ";")
                                                        If SArr1.Length > 2 Then
                                                            parentRule = SArr1(1)
                                                            Dim SArr3 As String() = Split(parentRule, ",")

                                                            If SArr3.Length < 3 Then
                                                                parentRule = Replace(parentRule, "BackColor:", "")
                                                            End If
                                                        End If

                                                        ' The minimum rule goes through the same test. A
                                                        ' rule with fewer than three semicolon parts is left
                                                        ' whole, so it keeps its "Font:" start and does not
                                                        ' begin with "BackColor".
                                                        If SArr2.Length > 2 Then
                                                            AlternateRule = SArr2(1)
                                                            Dim SArr4 As String() = Split(AlternateRule, ",")
                                                            If SArr4.Length < 3 Then
                                                                AlternateRule = Replace(AlternateRule, "BackColor:", "")
                                                            End If
                                                        End If

                                                    End If

                                                Catch ex As Exception

                                                    If Not StlP Is Nothing Then
                                                        GridQueryResults.Styles.Remove(StlP)
                                                    End If
                                                    Exit Sub

                                                End Try

                                                If Not StlA Is Nothing AndAlso Not StlP Is Nothing Then

                                                    ' Only rules reduced to a bare name reach
                                                    ' Color.FromName. An RGB rule still starts with
                                                    ' "BackColor" and keeps the back colour ParseString
                                                    ' already set on the style.
                                                    If Not parentRule.StartsWith("BackColor") Then
                                                        Dim parentColor As Color = Color.FromName(parentRule)
                                                        StlA.BackColor = parentColor
                                                    End If

                                                    If Not AlternateRule.StartsWith("BackColor") Then
                                                        Dim altBackColor As Color = Color.FromName(AlternateRule)
                                                        StlP.BackColor = altBackColor
                                                    End If

                                                    ' The measure takes its colours back from the parsed
                                                    ' styles. This way the first path can later turn
                                                    ' them into rule strings again through ToString.
                                                    QMes.IsExceptionDefined = True
                                                    QMes.MaximumBackColor = StlA.BackColor
                                                    QMes.MaximumForeColor = StlA.ForeColor
                                                    QMes.MaximumValue = SSQ.MaxValue
                                                    QMes.MinimumBackColor = StlP.BackColor
                                                    QMes.MinimumForeColor = StlP.ForeColor
                                                    QMes.MinimumValue = SSQ.MinValue

                                                    ' Alignment comes from the measure's own
                                                    ' "_MeasureStyle" on GridQueryControl, or else from
                                                    ' its "DataStyle". If neither style exists, the
                                                    ' alignment parsed from the rule string stays.
                                                    If Not GridQueryControl.Styles(QMes.MeasureCaption + "_MeasureStyle") Is Nothing Then
                                                        StlP.TextAlign = GridQueryControl.Styles(QMes.MeasureCaption + "_MeasureStyle").TextAlign
                                                        StlA.TextAlign = GridQueryControl.Styles(QMes.MeasureCaption + "_MeasureStyle").TextAlign
                                                    Else
                                                        If Not GridQueryControl.Styles("DataStyle") Is Nothing Then
                                                            StlP.TextAlign = GridQueryControl.Styles("DataStyle").TextAlign
                                                            StlA.TextAlign = GridQueryControl.Styles("DataStyle").TextAlign
                                                        End If
                                                    End If

                                                End If

                                                Exit For
                                            End If

                                        Next

                                    Next

                                End If


                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                ' The caught exception is discarded, and execution continues to the history entry
                ' and query run below.
                Dim zx As String = ""
            End Try

            ' When no history entry is given, regularName stays empty and the friendly name ends
            ' in "()".
            Dim regularName As String = ""
            If HistriSad IsNot Nothing Then
                regularName = HistriSad.ItemName
            End If
            ' Any earlier internal base entry is dropped, so each run creates a fresh one instead
            ' of reusing the last.
            If mvarQueryInternalBase IsNot Nothing Then
                mvarQueryInternalBase = Nothing
            End If
            ' Without a history entry the query of this table's histories is the parent, as in
            ' the other commands that record a step. The unique name is the drill type's first declared name
            ' in brackets, for example DownLastHistory gives "[GoPrevious]", a step a dashboard
            ' panel does not record. The friendly name is the localized Z0032_GOTO text
            ' followed by the entry's name in parentheses.
            mvarQueryInternalBase = New QueryHistory(If(HistriSad IsNot Nothing, HistriSad.Parent, mvarQueryHistories.Parent), GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.RexecuteBase)
            ' ItemName is left empty, and the entry's name appears only inside FriendlyName.
            mvarQueryInternalBase.ItemName = ""
            mvarQueryInternalBase.FriendlyName = My.Resources.CubePlayerLocalization.Z0032_GOTO + "(" + regularName + ")"
            mvarQueryInternalBase.ItemUniqueName = "[" + GarroTix.Connectors.MSOlap80.Constants.EnumNames.DeclaredName(IDT) + "]"
            ' The chosen MDX is run with True whenever the method gets this far, including after a
            ' swallowed rebuild error. It does not run after any of the Exit Sub paths above.
            ExecuteInternalQuery(MySqlCommand, True)

        End If
    End Sub

End Class
End Namespace
