' Works out the display format string for a query measure and expands a grouped grid.
' MeasureFormatCheckAndReturn either returns the measure's own format string, or finds the
' calculation that defines the measure and passes it to the cube's format lookup. It looks first
' in QueryWithMembers and then in the raw WithMeasureClauses text. Both bracket-stripping helpers
' reduce MDX-style names to plain dotted text so differently bracketed spellings of one name
' compare equal.
Imports System.Xml.Serialization
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Interop
Imports GarroTix.Adomd.Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.Common.Metadata
Imports GarroTix.Common.Tooltips

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        Private Sub sbi()
        End Sub

        ''' <summary>
        ''' Expands every node row and makes every row visible, so all subtotal levels show.
        ''' BeginUpdate/EndUpdate hold off repainting until the whole loop has run.
        ''' </summary>
        Private Sub GridExpandTreeSubtotals(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid)
            ThisGrid.BeginUpdate()
            For i As Integer = 0 To ThisGrid.Rows.Count - 1
                If ThisGrid.Rows(i).IsNode Then
                    ThisGrid.Rows(i).Node.Expanded = True
                End If
                ThisGrid.Rows(i).Visible = True
            Next
            ThisGrid.EndUpdate()
        End Sub


        ''' <summary>
        ''' Returns the format for Measure, or "" when anything throws. With NemojSKIP True, a
        ''' non-empty FormatString short-circuits all matching. Otherwise CalculSource stays "" when
        ''' no definition matches, and the cube lookup gets only the name.
        ''' </summary>
        Private Function MeasureFormatCheckAndReturn(ByVal Measure As QueryMeasure, Optional ByVal NemojSKIP As Boolean = True) As String
            Dim RetVal As String = ""
            Try
                If NemojSKIP Then
                    If Not String.IsNullOrEmpty(Measure.FormatString) Then Return Me.mvarSelectedCube.ProvjeriFormat(Measure.FormatString)
                End If

                Dim TestMeasureName As String = Measure.MeasureName
                Dim TestParent As String = ""
                Dim CalculSource As String = ""
                Dim izracunUQ As Boolean = False
                Dim expression As String = ""

                ' Calculation-period members are skipped. A member matches on an exact
                ' case-insensitive unique name or on its bracket-stripped form, and the first
                ' match wins.
                If Not Me.QueryWithMembers Is Nothing AndAlso QueryWithMembers.Count > 0 Then
                    For Each qwm As QueryWithMember In Me.QueryWithMembers
                        TestMeasureName = Measure.MeasureName
                        If qwm.QueryWithType = QueryWithTypeEnum.qwtCalculationPeriod Then Continue For
                        If qwm.UniqueName.ToLower = Measure.MeasureName.ToLower Then
                            CalculSource = qwm.Expression
                            izracunUQ = True
                            Exit For
                        End If
                        ' TestMeasureName is rebuilt from Measure.MeasureName at the top of each
                        ' pass, so it is never stripped twice.
                        TestMeasureName = OcistiZagradeVratiNaziv(TestMeasureName)
                        TestParent = OcistiZagradeVratiNaziv(qwm.UniqueName)
                        If TestParent.ToLower = TestMeasureName.ToLower Then
                            CalculSource = qwm.Expression
                            izracunUQ = True
                            Exit For
                        End If
                    Next
                End If
                If Not izracunUQ Then
                    TestMeasureName = Measure.MeasureName
                    Dim yy As String = ""
                    For Each sW_ As String In Me.WithMeasureClauses
                        TestMeasureName = Measure.MeasureName
                        ' CRLF line breaks become "|" and the chained replaces collapse runs of
                        ' pipes. For example, six pipes become "||" after the first replace and
                        ' "|" after the last. Blank lines therefore leave no empty parts in the
                        ' split.
                        yy = sW_.Replace(vbCrLf, "|")
                        yy = yy.Replace("|||||", "|")
                        yy = yy.Replace("||||", "|")
                        yy = yy.Replace("|||", "|")
                        yy = yy.Replace("||", "|")
                        Dim sTemp As String = ""
                        Dim sp() As String
                        sp = Split(yy, "|")
                        ' Only clauses splitting into three or more parts are considered. A
                        ' substring match in part 0 or 1 is tried before an exact comparison of
                        ' stripped part 1, and the whole unsplit clause becomes CalculSource.
                        If sp.Length > 2 AndAlso sp(0).ToLower.Contains(Measure.MeasureName.ToLower) Then
                            CalculSource = sW_
                            izracunUQ = True
                            Exit For
                        Else
                            If sp.Length > 2 AndAlso sp(1).ToLower.Contains(Measure.MeasureName.ToLower) Then
                                CalculSource = sW_
                                izracunUQ = True
                                Exit For
                            Else
                                If sp.Length > 2 Then
                                    TestMeasureName = OcistiZagradeVratiNazivBezMeasures(TestMeasureName)
                                    TestParent = OcistiZagradeVratiNazivBezMeasures(sp(1))
                                    If TestParent.ToLower.Equals(TestMeasureName.ToLower) Then
                                        CalculSource = sW_
                                        izracunUQ = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
                ' Runs whether or not a definition was found.
                RetVal = mvarSelectedCube.MeasureFormatFromUniqueName_CellSetStart(Measure.MeasureName, CalculSource)
            Catch ex As Exception
                ErrorMessage("QueryResultTable - 18760 MeasureFormat Step 1", ex.Message, " ")
            End Try
            Return RetVal
        End Function

        ''' <summary>
        ''' Strips outer brackets and turns "].[" separators into dots. For example,
        ''' "[2001].[determinant].[2]" loses its first and last characters to give
        ''' "2001].[determinant].[2", which becomes "2001.determinant.2". Any exception yields "".
        ''' </summary>
        Private Function OcistiZagradeVratiNaziv(ByVal Naziv As String) As String
            Dim sRetVal As String = Naziv.Trim

            Try
                ' An escaped "]]" is swapped for a placeholder first so the bracket replacements
                ' below cannot split it. It is restored at the end.
                sRetVal = sRetVal.Replace("]]", "MiMiKCPJOJO123||") ' takva stvar postoji npr kod individualTaxVolumeLodging

                If sRetVal.StartsWith("[") AndAlso sRetVal.EndsWith("]") Then
                    ' ovako napisani parametri [2001].[determinant].[2]
                    sRetVal = sRetVal.Substring(1, sRetVal.Length - 1)
                    sRetVal = sRetVal.Substring(0, sRetVal.Length - 1)
                    sRetVal = sRetVal.Replace("].[", ".")
                Else
                    ' ovako napisani parametri [Total].[2]
                    If sRetVal.StartsWith("[") Then
                        sRetVal = sRetVal.Substring(1, sRetVal.Length - 1)
                        sRetVal = sRetVal.Replace("].[", ".")
                        ' With only a leading bracket, a bare "]." is also joined. For example,
                        ' "[Total].X" becomes "Total.X".
                        sRetVal = sRetVal.Replace("].", ".")
                    Else
                        If sRetVal.EndsWith("]") Then
                            ' ovako napisani parametri 2000].[4]
                            sRetVal = sRetVal.Substring(0, sRetVal.Length - 1)
                            sRetVal = sRetVal.Replace("].[", ".")
                            ' "2000].[4]" becomes "2000].[4" and then "2000.4".
                            sRetVal = sRetVal.Replace(".[", ".")
                        Else
                            sRetVal = sRetVal.Replace("].[", ".")
                        End If
                    End If
                End If
                sRetVal = sRetVal.Replace("MiMiKCPJOJO123||", "]]")
            Catch ex As Exception
                sRetVal = ""
            End Try

            Return sRetVal
        End Function

        ''' <summary>
        ''' Drops a leading measures-hierarchy prefix, then always removes the first and last
        ''' characters. If mvarMeasuresHUn holds "[MEASURES]", then "[Measures].[Sales]" becomes
        ''' "[Sales]" and then "Sales".
        ''' </summary>
        Private Function OcistiZagradeVratiNazivBezMeasures(ByVal Naziv As String) As String
            Dim sRetVal As String = Naziv.Trim

            Try
                sRetVal = sRetVal.Replace("]]", "MiMiKCPJOJO123||") ' takva stvar postoji npr kod individualTaxVolumeLodging


                ' The prefix test compares the upper-cased name, so any lowercase letters in
                ' mvarMeasuresHUn prevent a match.
                If sRetVal.ToUpper.StartsWith(Me.mvarMeasuresHUn & ".") Then
                    sRetVal = sRetVal.Substring((Me.mvarMeasuresHUn & ".").Length, sRetVal.Length - (Me.mvarMeasuresHUn & ".").Length)
                End If


                ' An empty string, or a single character after the prefix is removed, makes
                ' Substring throw, and the catch returns "".
                sRetVal = sRetVal.Substring(0, sRetVal.Length - 1)
                sRetVal = sRetVal.Substring(1, sRetVal.Length - 1)

                sRetVal = sRetVal.Replace("MiMiKCPJOJO123||", "]]")
            Catch ex As Exception
                sRetVal = ""
            End Try

            Return sRetVal
        End Function

    End Class

End Namespace
