' Applies table-level and per-measure cell styles to the query result grid of the static report
' table source. PrepareMeasureStyles gives each query measure its own grid style, named after its
' caption. That style is seeded from DataStyle and then overlaid with whatever style string the
' measure carries. SetTableStyle copies a chosen table setting into the shared table-style object
' in mvarIQueryTableStyle, clears the grid's named styles and re-parses them from it, optionally
' rebuilds measure styles, and finishes by calling SetTableStyleTransparent. That last method
' records whether the chosen style uses a background picture, in both the table-style object and
' the query result.
#Region "Imports"

Imports System

Imports System.Windows.Forms
Imports System.Drawing
Imports System.Drawing.Printing

Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid
Imports C1.C1Preview
Imports C1.Win.C1FlexGridPrintable

Imports GarroTix.Connectors.MSOlap80.ADODB
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource

    Inherits CubePlayerStaticReportBaseSource

#Region " style "


    ''' <summary>
    ''' Runs in two passes around the table-style object's own PrepareMeasureStyles. The first pass
    ''' makes sure each measure has a grid style called caption plus "_MeasureStyle" (a measure
    ''' captioned Sales gets "Sales_MeasureStyle"), seeds it from DataStyle and blanks the measure's
    ''' Style string. The second pass parses whatever non-empty Style strings the measures hold
    ''' afterwards into those grid styles. Measures whose Style stays empty keep the DataStyle copy.
    ''' </summary>
    Public Overridable Sub PrepareMeasureStyles()
        ' Returns quietly when there is no result, no table-style object or no measures, leaving
        ' every grid style untouched.
        If mvarQueryStaticResult Is Nothing Then Exit Sub
        If mvarIQueryTableStyle Is Nothing Then Exit Sub
        If mvarQueryStaticResult.QueryMeasures Is Nothing Then Exit Sub
        If mvarQueryStaticResult.QueryMeasures.Count <= 0 Then Exit Sub

        ' Any exception ends the method silently; measures already processed keep their changes
        ' and the rest are skipped.
        Try
            Dim aMeasure As QueryMeasure
            Dim barCellStyle As CellStyle

            For Each aMeasure In mvarQueryStaticResult.QueryMeasures

                ' Looks up or creates the per-measure style; because the name is built only from
                ' the caption, two measures with the same caption share one style.
                If GridQueryControl.Styles(aMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                    barCellStyle = GridQueryResults.Styles.Add(aMeasure.MeasureCaption & "_MeasureStyle")
                Else
                    barCellStyle = GridQueryResults.Styles(aMeasure.MeasureCaption & "_MeasureStyle")
                End If
                ' Seeding from DataStyle's BuildString gives each measure style the table's data
                ' appearance as a base before any measure-specific string is applied; when
                ' DataStyle is absent the style keeps whatever it already had.
                If Not GridQueryControl.Styles("DataStyle") Is Nothing Then
                    barCellStyle.ParseString(GridQueryControl.Styles("DataStyle").BuildString)
                End If

                ' Blanking the Style string lets the second pass tell which measures received a
                ' style from the table-style object, since any still empty are skipped there.
                aMeasure.Style = ""
            Next

            ' Only when the table-style object reports measure styles does it get a chance to fill
            ' measure Style strings; otherwise every Style stays empty and the second pass changes
            ' nothing.
            If mvarIQueryTableStyle.IsMeasureStyleDefined = True Then
                mvarIQueryTableStyle.PrepareMeasureStyles(mvarQueryStaticResult.QueryMeasures)
            End If

            ' Second pass fetches the same named style again, because barCellStyle still points at
            ' the last style from the first pass.
            For Each aMeasure In mvarQueryStaticResult.QueryMeasures
                barCellStyle = Nothing

                If GridQueryControl.Styles(aMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                    barCellStyle = GridQueryResults.Styles.Add(aMeasure.MeasureCaption & "_MeasureStyle")
                Else
                    barCellStyle = GridQueryResults.Styles(aMeasure.MeasureCaption & "_MeasureStyle")
                End If

                If aMeasure.Style <> "" Then
                    If Not barCellStyle Is Nothing Then
                        ' If the measure's style string fails to parse, DataStyle is parsed over
                        ' the style again so it falls back to the table's data appearance.
                        If barCellStyle.ParseString(aMeasure.Style) = False Then
                            'NismoUspjesnoParsiraliJeLiNijeStilOvevrajEgaSDatastyle
                            If Not GridQueryControl.Styles("DataStyle") Is Nothing Then
                                barCellStyle.ParseString(GridQueryControl.Styles("DataStyle").BuildString)
                            End If
                        End If
                    End If
                End If

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Applies a saved table setting to the grid after asking the user whether measure styles
    ''' should be replaced too. The answer decides whether the table data style is copied, whether
    ''' per-measure and minimum/maximum styles are cleared, and whether measure styles are rebuilt
    ''' from the new data style. A Nothing setting returns before the question is asked.
    ''' </summary>
    Public Sub SetTableStyle(ByRef MyTableStyle As QueryTableSetting)
        If MyTableStyle Is Nothing Then Exit Sub
        Dim OverrideMeasureStyleAsWell As Boolean

        ' The dialog appears on every call, before anything is copied, so each caller of this
        ' method involves the user.
        OverrideMeasureStyleAsWell = MessageBox.Show("Would you like to override measure style also?", "CubePlayer", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = Windows.Forms.DialogResult.Yes
        Try
            ' Every style string of the setting is copied into the shared table-style object, and
            ' the grid styles below are parsed from that object rather than from MyTableStyle
            ' directly.
            mvarIQueryTableStyle.QueryStyleType_Table = MyTableStyle.QueryStyleType_Table
            mvarIQueryTableStyle.QueryAverageBottomStyle = MyTableStyle.QueryAverageBottomStyle
            mvarIQueryTableStyle.QueryAverageRightBottomStyle = MyTableStyle.QueryAverageRightBottomStyle
            mvarIQueryTableStyle.QueryAverageRightStyle = MyTableStyle.QueryAverageRightStyle
            mvarIQueryTableStyle.QueryDifferenceBottomStyle = MyTableStyle.QueryDifferenceBottomStyle
            mvarIQueryTableStyle.QueryDifferenceRightBottomStyle = MyTableStyle.QueryDifferenceRightBottomStyle
            mvarIQueryTableStyle.QueryDifferenceRightStyle = MyTableStyle.QueryDifferenceRightStyle
            mvarIQueryTableStyle.QueryMaxStyle = MyTableStyle.QueryMaxStyle
            mvarIQueryTableStyle.QueryMinStyle = MyTableStyle.QueryMinStyle
            mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle = MyTableStyle.QueryPercentInSeriesBottomStyle
            mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle = MyTableStyle.QueryPercentInSeriesRightBottomStyle
            mvarIQueryTableStyle.QueryPercentInSeriesRightStyle = MyTableStyle.QueryPercentInSeriesRightStyle
            mvarIQueryTableStyle.QueryPercentInSetBottomStyle = MyTableStyle.QueryPercentInSetBottomStyle
            mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle = MyTableStyle.QueryPercentInSetRightBottomStyle
            mvarIQueryTableStyle.QueryPercentInSetRightStyle = MyTableStyle.QueryPercentInSetRightStyle
            mvarIQueryTableStyle.QueryRankBottomStyle = MyTableStyle.QueryRankBottomStyle
            mvarIQueryTableStyle.QueryRankRightBottomStyle = MyTableStyle.QueryRankRightBottomStyle
            mvarIQueryTableStyle.QueryRankRightStyle = MyTableStyle.QueryRankRightStyle
            mvarIQueryTableStyle.QuerySumsBottomStyle = MyTableStyle.QuerySumsBottomStyle
            mvarIQueryTableStyle.QuerySumsRightBottomStyle = MyTableStyle.QuerySumsRightBottomStyle
            mvarIQueryTableStyle.QuerySumsRightStyle = MyTableStyle.QuerySumsRightStyle
            mvarIQueryTableStyle.QueryTableColumnHeaderStyle = MyTableStyle.QueryTableColumnHeaderStyle
            ' The data style is copied only on a Yes answer; on No the object keeps its previous
            ' data style string.
            If OverrideMeasureStyleAsWell = True Then
                mvarIQueryTableStyle.QueryTableDataStyle = MyTableStyle.QueryTableDataStyle
            End If

            mvarIQueryTableStyle.QueryTableEmptyAreaStyle = MyTableStyle.QueryTableEmptyAreaStyle
            mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle = MyTableStyle.QueryTableExtraColumnHeaderStyle
            mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle = MyTableStyle.QueryTableExtraRowHeaderStyle
            mvarIQueryTableStyle.QueryTableRowHeaderStyle = MyTableStyle.QueryTableRowHeaderStyle
            mvarIQueryTableStyle.QuerySubtotalStyle = MyTableStyle.QuerySubtotalStyle

            With GridQueryResults
                ' BeginUpdate suspends repainting while styles are cleared and re-parsed; the
                ' Finally guarantees EndUpdate even when a step throws, after which the exception
                ' reaches the outer handler.
                .BeginUpdate()
                Try
                Dim DataStyleAkoJeOveridanoAliTriGaNePromjeni_InAcase As String
                ' The data style string is captured before the clearing loop because clearing
                ' DataStyle first would leave nothing to rebuild it from on a No answer. On No the
                ' grid's current DataStyle is kept, and on Yes the new setting's string is used.
                ' If the grid has no DataStyle, reading it throws and the user sees the error
                ' message.
                If OverrideMeasureStyleAsWell = False Then
                    DataStyleAkoJeOveridanoAliTriGaNePromjeni_InAcase = GridQueryResults.Styles("DataStyle").BuildString
                Else
                    DataStyleAkoJeOveridanoAliTriGaNePromjeni_InAcase = mvarIQueryTableStyle.QueryTableDataStyle
                End If

                ' Styles whose names contain the per-measure or minimum/maximum suffixes are
                ' cleared only on Yes; every other style in the collection is cleared
                ' unconditionally, including any that no line below re-parses, which then stay
                ' empty.
                For Each aStyle As CellStyle In .Styles
                    If aStyle.Name.Contains("_MeasureStyle") Or aStyle.Name.Contains("_MINIMUM") Or aStyle.Name.Contains("_MAXIMUM") Then
                        If OverrideMeasureStyleAsWell = True Then
                            aStyle.Clear()
                        End If
                    Else
                        aStyle.Clear()
                    End If
                Next

                ' Each named grid style is rebuilt from the matching string in the table-style
                ' object, and a style missing from the grid is skipped without error.
                If Not .Styles("TableColumnHeaderStyle") Is Nothing Then .Styles("TableColumnHeaderStyle").ParseString(mvarIQueryTableStyle.QueryTableColumnHeaderStyle)
                If Not .Styles("TableRowHeaderStyle") Is Nothing Then .Styles("TableRowHeaderStyle").ParseString(mvarIQueryTableStyle.QueryTableRowHeaderStyle)
                If Not .Styles("DataStyle") Is Nothing Then .Styles("DataStyle").ParseString(DataStyleAkoJeOveridanoAliTriGaNePromjeni_InAcase)

                If Not .Styles("TableExtraColumnHeaderStyle") Is Nothing Then .Styles("TableExtraColumnHeaderStyle").ParseString(mvarIQueryTableStyle.QueryTableExtraColumnHeaderStyle)
                If Not .Styles("TableExtraRowHeaderStyle") Is Nothing Then .Styles("TableExtraRowHeaderStyle").ParseString(mvarIQueryTableStyle.QueryTableExtraRowHeaderStyle)

                If Not .Styles("EmptyArea") Is Nothing Then .Styles("EmptyArea").ParseString(mvarIQueryTableStyle.QueryTableEmptyAreaStyle)

                ' The aggregate styles for percent, sums, max/min, average, rank, difference and
                ' subtotal follow the same pattern, each bottom, right-bottom and right variant
                ' mapped to its own property.
                If Not .Styles("QueryPercentInSeriesBottomStyle") Is Nothing Then .Styles("QueryPercentInSeriesBottomStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSeriesBottomStyle)
                If Not .Styles("QueryPercentInSeriesRightBottomStyle") Is Nothing Then .Styles("QueryPercentInSeriesRightBottomStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightBottomStyle)
                If Not .Styles("QueryPercentInSeriesRightStyle") Is Nothing Then .Styles("QueryPercentInSeriesRightStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSeriesRightStyle)

                If Not .Styles("QueryPercentInSetBottomStyle") Is Nothing Then .Styles("QueryPercentInSetBottomStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSetBottomStyle)
                If Not .Styles("QueryPercentInSetRightBottomStyle") Is Nothing Then .Styles("QueryPercentInSetRightBottomStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSetRightBottomStyle)
                If Not .Styles("QueryPercentInSetRightStyle") Is Nothing Then .Styles("QueryPercentInSetRightStyle").ParseString(mvarIQueryTableStyle.QueryPercentInSetRightStyle)

                If Not .Styles("QuerySumsBottomStyle") Is Nothing Then .Styles("QuerySumsBottomStyle").ParseString(mvarIQueryTableStyle.QuerySumsBottomStyle)
                If Not .Styles("QuerySumsRightBottomStyle") Is Nothing Then .Styles("QuerySumsRightBottomStyle").ParseString(mvarIQueryTableStyle.QuerySumsRightBottomStyle)
                If Not .Styles("QuerySumsRightStyle") Is Nothing Then .Styles("QuerySumsRightStyle").ParseString(mvarIQueryTableStyle.QuerySumsRightStyle)

                If Not .Styles("QueryMaxStyle") Is Nothing Then .Styles("QueryMaxStyle").ParseString(mvarIQueryTableStyle.QueryMaxStyle)
                If Not .Styles("QueryMinStyle") Is Nothing Then .Styles("QueryMinStyle").ParseString(mvarIQueryTableStyle.QueryMinStyle)

                If Not .Styles("QueryAverageBottomStyle") Is Nothing Then .Styles("QueryAverageBottomStyle").ParseString(mvarIQueryTableStyle.QueryAverageBottomStyle)
                If Not .Styles("QueryAverageRightBottomStyle") Is Nothing Then .Styles("QueryAverageRightBottomStyle").ParseString(mvarIQueryTableStyle.QueryAverageRightBottomStyle)
                If Not .Styles("QueryAverageRightStyle") Is Nothing Then .Styles("QueryAverageRightStyle").ParseString(mvarIQueryTableStyle.QueryAverageRightStyle)

                If Not .Styles("QueryRankBottomStyle") Is Nothing Then .Styles("QueryRankBottomStyle").ParseString(mvarIQueryTableStyle.QueryRankBottomStyle)
                If Not .Styles("QueryRankRightBottomStyle") Is Nothing Then .Styles("QueryRankRightBottomStyle").ParseString(mvarIQueryTableStyle.QueryRankRightBottomStyle)
                If Not .Styles("QueryRankRightStyle") Is Nothing Then .Styles("QueryRankRightStyle").ParseString(mvarIQueryTableStyle.QueryRankRightStyle)

                If Not .Styles("QueryDifferenceBottomStyle") Is Nothing Then .Styles("QueryDifferenceBottomStyle").ParseString(mvarIQueryTableStyle.QueryDifferenceBottomStyle)
                If Not .Styles("QueryDifferenceRightBottomStyle") Is Nothing Then .Styles("QueryDifferenceRightBottomStyle").ParseString(mvarIQueryTableStyle.QueryDifferenceRightBottomStyle)
                If Not .Styles("QueryDifferenceRightStyle") Is Nothing Then .Styles("QueryDifferenceRightStyle").ParseString(mvarIQueryTableStyle.QueryDifferenceRightStyle)

                If Not .Styles("QuerySubtotalStyle") Is Nothing Then .Styles("QuerySubtotalStyle").ParseString(mvarIQueryTableStyle.QuerySubtotalStyle)

                If OverrideMeasureStyleAsWell = True Then
                    ' Read after DataStyle was re-parsed, so this string reflects the data style
                    ' just applied.
                    Dim barStyle As CellStyle = .Styles("DataStyle")
                    Dim DataStyleString As String = barStyle.BuildString

                    ' Every measure receives the same data style string before the table-style
                    ' object's measure styles are removed, re-added and prepared from these
                    ' measures, in that order.
                    For Each aMeasure As QueryMeasure In QueryStaticResult.QueryMeasures
                        aMeasure.Style = DataStyleString
                    Next

                    mvarIQueryTableStyle.RemoveMeasureStyle(True)
                    mvarIQueryTableStyle.AddMeasureStyles(QueryStaticResult.QueryMeasures)
                    mvarIQueryTableStyle.PrepareMeasureStyles(QueryStaticResult.QueryMeasures)


                    'idenatn za jedne vratiti stile od prije
                    'za druge koji su izmjenjeni, sasvim razumjeno ih resetirati na DataStyleString

                    For Each aCellStyle As CellStyle In .Styles
                        ' The caption is recovered by removing all three suffixes:
                        ' "Sales_MINIMUM", "Sales_MAXIMUM" and "Sales_MeasureStyle" all give
                        ' "Sales". A name with none of them, such as DataStyle, is left as is and
                        ' only matters if some measure has that exact caption.
                        Dim MeasureCaption As String = aCellStyle.Name.Replace("_MINIMUM", "").Replace("_MAXIMUM", "").Replace("_MeasureStyle", "")
                        ' Per-measure styles are reset to the new data style whether or not a
                        ' matching measure is found.
                        If aCellStyle.Name.Contains("_MeasureStyle") Then
                            aCellStyle.Clear()
                            aCellStyle.ParseString(DataStyleString)
                        End If

                        Dim aMeasure As QueryMeasure = QueryStaticResult.QueryMeasures.GetByCaption(MeasureCaption)
                        If Not aMeasure Is Nothing Then
                            ' For a measure with IsExceptionDefined, the matching style is reset
                            ' to the data style. Minimum and maximum styles then take the
                            ' measure's minimum or maximum back and fore colours, while a
                            ' _MeasureStyle style simply stays at the data style.
                            If aMeasure.IsExceptionDefined = True Then
                                aCellStyle.Clear()
                                aCellStyle.ParseString(DataStyleString)
                                If aCellStyle.Name.Contains("_MINIMUM") Then
                                    aCellStyle.BackColor = aMeasure.MinimumBackColor
                                    aCellStyle.ForeColor = aMeasure.MinimumForeColor
                                ElseIf aCellStyle.Name.Contains("_MAXIMUM") Then
                                    aCellStyle.BackColor = aMeasure.MaximumBackColor
                                    aCellStyle.ForeColor = aMeasure.MaximumForeColor
                                End If
                            End If
                        End If
                    Next
                End If

                ' Rows and columns are resized only after all styles are in place, so sizes follow
                ' the newly applied styles.
                .AutoSizeCols()
                .AutoSizeRows()

                ' Uses the setting's ItemName to decide whether a background-picture style
                ' applies; it runs inside the update block, so its changes land before EndUpdate.
                SetTableStyleTransparent(MyTableStyle.ItemName)

                Finally
                    .EndUpdate()
                End Try
            End With

        Catch ex As Exception
            ' Any failure while copying or applying is shown to the user instead of propagating,
            ' and grid styles may be left partly applied.
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Matches the style name against seven fixed names and records a flag, the style name and the
    ''' picture for that name. Only "TR Green" and "TR Blue" also set the grid control's background
    ''' image, stretched. For the other names and for the fallback branch the grid's background
    ''' image is not touched, so one set by an earlier call remains.
    ''' </summary>
    Public Sub SetTableStyleTransparent(ByVal TableStyleName As String)
        If TableStyleName = "TR Green" Then
            GridQueryControl.BackgroundImage = My.Resources.PozadinaGreen
            GridQueryControl.BackgroundImageLayout = ImageLayout.Stretch


            ' The same three values are kept in two places, the table-style object through
            ' SetValue keys and QueryStaticResult through properties, so each branch updates both
            ' together.
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaGreen)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaGreen
        ElseIf TableStyleName = "TR Blue" Then
            GridQueryControl.BackgroundImage = My.Resources.PozadinaBlue
            GridQueryControl.BackgroundImageLayout = ImageLayout.Stretch

            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBlue)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBlue
        ElseIf TableStyleName = "TR Oak" Then
            ' The remaining named styles only record the picture and leave GridQueryControl's
            ' background as it is.
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaOak)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaOak
        ElseIf TableStyleName = "TR SteelBlue" Then
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaSteelBlue)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaSteelBlue
        ElseIf TableStyleName = "TR SteelBlack" Then
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBlack)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBlack
        ElseIf TableStyleName = "TR Dust" Then
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaDust)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaDust
        ElseIf TableStyleName = "TR Dark" Then
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", True)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", TableStyleName)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaDark)

            QueryStaticResult.IsItStilSaSlikom_Tablica = True
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = TableStyleName
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaDark
        Else
            ' Any other name, including Nothing or an empty string, clears the flag and the name
            ' but still stores the blue picture, so every branch leaves a picture assigned.
            mvarIQueryTableStyle.SetValue("IsItStilSaSlikom_Tablica", False)
            mvarIQueryTableStyle.SetValue("StilSaSlikom_NazivSlike_Tablica", "")
            mvarIQueryTableStyle.SetValue("StilSaSlikom_Slika_Tablica", My.Resources.PozadinaBlue)

            QueryStaticResult.IsItStilSaSlikom_Tablica = False
            QueryStaticResult.StilSaSlikom_NazivSlike_Tablica = ""
            QueryStaticResult.StilSaSlikom_Slika_Tablica = My.Resources.PozadinaBlue
        End If
    End Sub

#End Region

End Class
End Namespace
