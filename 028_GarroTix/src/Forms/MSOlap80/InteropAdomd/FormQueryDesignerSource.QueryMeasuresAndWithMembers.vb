' Builds the measure list of a query table result and collects hidden WITH member expressions for
' a query. FillQueryMeasures first adds the measures ticked in the measure list view, then adds
' measures named in the column tuples, then those in the row tuples, so list order follows that
' sequence. Tuple keys are reduced to a bare measure name and looked up in the cube; names the
' cube lacks are resolved from the MDX command text instead. WithFromHidenWithMembers reads the
' WITH member expression of each parsed server object and joins the non-empty ones with a pipe.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource

    ''' <summary>
    ''' newQTR is expected to arrive with a usable QueryMeasures collection, since this method only
    ''' appends to it.
    ''' </summary>
    Private Sub FillQueryMeasures(ByRef newQTR As QueryContext.QueryTableResult, ByVal tuplesColMeasures As Dictionary(Of String, String), ByVal tuplesRowMeasures As Dictionary(Of String, String), ByVal myMdxcommand As String)
        Dim newMeasure As QueryContext.QueryMeasure

        ' Each list item's Tag holds a Server.Measure; only measures flagged IsIncluded are
        ' copied. Unlike the tuple measures below, these are added without checking for
        ' duplicates.
        For Each lvi As ListViewItem In MeasureDataSource.ListViewControl.Items
            If CType(lvi.Tag, Server.Measure).IsIncluded = True Then
                newMeasure = New QueryContext.QueryMeasure
                newMeasure.MeasureName = DirectCast(lvi.Tag, Server.Measure).UniqueName
                newMeasure.MeasureCaption = DirectCast(lvi.Tag, Server.Measure).Caption
                newMeasure.FormatString = DirectCast(lvi.Tag, Server.Measure).FormatString
                ' FormatStringToUse starts out equal to the measure's own FormatString.
                newMeasure.FormatStringToUse = DirectCast(lvi.Tag, Server.Measure).FormatString
                newQTR.QueryMeasures.Add(newMeasure)
            End If
        Next

        ' Verifica se exista Measures nas tuplos Col
        If tuplesColMeasures.Count > 0 Then
            For Each tpmealks As KeyValuePair(Of String, String) In tuplesColMeasures
                ' Replace drops every occurrence of the measures prefix plus a dot, so a key of
                ' that prefix followed by ".[Sales]" becomes "[Sales]", and the two bracket checks
                ' then leave "Sales".
                Dim mes As String = tpmealks.Key.Replace(mvarQueryDesigner.measuresHUn & ".", "")
                If mes.StartsWith("[") Then mes = mes.Substring(1, mes.Length - 1)
                If mes.EndsWith("]") Then mes = mes.Substring(0, mes.Length - 1)

                ' The bare name is looked up in the cube's measures; a measure the cube does not
                ' define is resolved through the tuple's value instead.
                Dim m As Server.Measure = mvarQueryDesigner.Cube.Measures.Item(mes)
                If m IsNot Nothing Then
                    newMeasure = New QueryContext.QueryMeasure
                    newMeasure.MeasureName = m.UniqueName
                    newMeasure.MeasureCaption = m.Caption
                    newMeasure.FormatString = m.FormatString
                    newMeasure.FormatStringToUse = m.FormatString
                Else
                    ' GetWithMeasure receives the tuple value and the full MDX command, so the
                    ' measure is built from the query text rather than from the cube.
                    Dim m2 As Server.Measure = CubePlayerResultsTableSource.GetWithMeasure(tpmealks.Value, myMdxcommand)
                    newMeasure = New QueryContext.QueryMeasure
                    newMeasure.MeasureName = m2.UniqueName
                    newMeasure.MeasureCaption = m2.Caption
                    newMeasure.FormatString = m2.FormatString
                    newMeasure.FormatStringToUse = m2.FormatString
                End If

                If newMeasure IsNot Nothing Then
                    ' A tuple measure is skipped when the list already contains an equal entry, so
                    ' a measure that is both ticked and placed on an axis is kept only once.
                    If (newQTR.QueryMeasures.Contains(newMeasure) = False) Then
                        newQTR.QueryMeasures.Add(newMeasure)
                    End If
                End If
            Next
        End If

        ' Verifica se exista Measures nas tuplos Row
        If tuplesRowMeasures.Count > 0 Then
            ' Row tuples are handled exactly like column tuples, so row measures follow column
            ' measures in the list.
            For Each tpmealks As KeyValuePair(Of String, String) In tuplesRowMeasures
                Dim mes As String = tpmealks.Key.Replace(mvarQueryDesigner.measuresHUn & ".", "")
                If mes.StartsWith("[") Then mes = mes.Substring(1, mes.Length - 1)
                If mes.EndsWith("]") Then mes = mes.Substring(0, mes.Length - 1)

                Dim m As Server.Measure = mvarQueryDesigner.Cube.Measures.Item(mes)
                If m IsNot Nothing Then
                    newMeasure = New QueryContext.QueryMeasure
                    newMeasure.MeasureName = m.UniqueName
                    newMeasure.MeasureCaption = m.Caption
                    newMeasure.FormatString = m.FormatString
                    newMeasure.FormatStringToUse = m.FormatString
                Else
                    Dim m2 As Server.Measure = CubePlayerResultsTableSource.GetWithMeasure(tpmealks.Value, myMdxcommand)
                    newMeasure = New QueryContext.QueryMeasure
                    newMeasure.MeasureName = m2.UniqueName
                    newMeasure.MeasureCaption = m2.Caption
                    newMeasure.FormatString = m2.FormatString
                    newMeasure.FormatStringToUse = m2.FormatString
                End If
                If newMeasure IsNot Nothing Then
                    If (newQTR.QueryMeasures.Contains(newMeasure) = False) Then
                        newQTR.QueryMeasures.Add(newMeasure)
                    End If
                End If
            Next
        End If
    End Sub


    ''' <summary>
    ''' Returns an empty string when parserObjs is Nothing or when no object carries a WITH
    ''' expression.
    ''' </summary>
    Private Function WithFromHidenWithMembers(ByVal parserObjs As Parser.ParserObjects) As String
        Dim myW As String = ""
        Dim myWE As String = ""
        If parserObjs IsNot Nothing Then
            For Each obj In parserObjs
                Dim b = obj.ServerObject
                Dim key As Boolean = True
                myWE = ""
                ' Select Case on True runs the first Case whose comparison is True. The checks
                ' compare exact runtime types, so a subclass of any listed type matches nothing
                ' and contributes no expression.
                Select Case key
                    Case b.GetType Is GetType(Server.Member)
                        myWE = CType(b, Server.Member).WithMemberExpression
                    Case b.GetType Is GetType(Server.CPMember)
                        myWE = CType(b, Server.CPMember).WithMemberExpression
                    Case b.GetType Is GetType(Server.CPLevel)
                        myWE = CType(b, Server.CPLevel).WithMemberExpression
                    Case b.GetType Is GetType(Server.TimeMember)
                        myWE = CType(b, Server.TimeMember).WithMemberExpression
                    Case b.GetType Is GetType(Server.RangeMember)
                        myWE = CType(b, Server.RangeMember).WithMemberExpression
                    Case b.GetType Is GetType(Server.Level)
                        myWE = CType(b, Server.Level).WithMemberExpression
                    Case b.GetType Is GetType(Server.Measure)
                        myWE = CType(b, Server.Measure).WithMemberExpression
                    Case b.GetType Is GetType(Server.Heirarchy)
                        myWE = CType(b, Server.Heirarchy).WithMemberExpression
                    Case b.GetType Is GetType(Server.LocalCalculatedMember)
                        myWE = CType(b, Server.LocalCalculatedMember).WithMemberExpression
                    Case b.GetType Is GetType(Server.LocalCalculatedSet)
                        myWE = CType(b, Server.LocalCalculatedSet).WithMemberExpression
                    Case b.GetType Is GetType(Server.NamedSet)
                        myWE = CType(b, Server.NamedSet).WithMemberExpression
                End Select
                ' Empty expressions are skipped, so no blank segments appear between pipes.
                If Not String.IsNullOrEmpty(myWE) Then
                    myW = myW & myWE & "|"
                End If
            Next
            If (myW.Length > 0) Then
                ' Removes the trailing separator, turning "A|B|" into "A|B".
                myW = myW.Substring(0, myW.Length - 1)
            End If
        End If
        Return myW
    End Function


End Class
End Namespace
