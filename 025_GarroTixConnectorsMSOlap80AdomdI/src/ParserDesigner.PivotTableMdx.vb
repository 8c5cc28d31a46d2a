' Builds an MDX set expression for one pivot-table axis from the parser's hierarchies and the
' selections held in PivotHcolumns or PivotHrows. It first resolves each parser hierarchy to a
' server Heirarchy through its matching parser object. For each hierarchy it starts from the All
' member, or from an open brace for measures, and drills level by level through the members marked
' "active". It then joins the per-hierarchy sets with nested CrossJoin calls. When condition text
' was produced, the joined set is wrapped in a Filter and unioned with a tuple of All members or
' measures. Columns and rows go through the same steps with separate state, chosen by
' ParserAxisIndex.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class ParserDesigner


#Region " Generate Pivot Table"
    ''' <summary>
    ''' Returns the set text for the axis picked by ParserAxisIndex, and the h argument is
    ''' overwritten while hierarchies are resolved. Any exception is swallowed by the Catch, and the
    ''' function then ends without a Return, so it yields Nothing.
    ''' </summary>
    Private Function GeneatePivotTableMDX(ByVal h As Heirarchy, Optional ByVal AxisIndex As ParserAxisIndex = ParserAxisIndex.AxisIndexUndefined) As String
        ' Maps each upper-cased level unique name to a dictionary from member key to state, and
        ' only entries whose state is "active" are used below.
        Dim oHierarchy As New Dictionary(Of String, Dictionary(Of String, String))
        Dim d As New Dictionary(Of String, String)
        Try
            Dim level As Int32 = 0
            Dim ocount As Int32
            Dim olevel As Int32 = 0
            Dim sall As String = ""
            Dim selement As String = ""
            Dim svseperator As String = ""
            Dim icurrentlevel As Int32 = 0
            Dim strAllelements As String = ""
            Dim sLevelElements As String = ""
            Dim sDimFilter As String = ""
            Dim icount As Int32 = 0
            Dim scolumns As String = ""
            Dim srows As String = ""
            Dim sfooter As String = ""
            Dim sheader As String = ""
            Dim scurmbr As String = ""
            Dim sDifference As String = ""
            Dim srs As String = ""
            Dim svseperatorrows As String = ""
            Dim dimcolumns As New List(Of String)
            Dim dimrows As New List(Of String)
            Dim iDimRows As Int32 = 0
            Dim HeirarchiesColumns As New CPHeirarchies
            Dim heirarchiesRows As New CPHeirarchies
            ' Set only in the row path, when a Measure object is resolved to its hierarchy.
            Dim AllifAllthere As Boolean = False
            ' Lets only the first Measure object met be turned into its hierarchy, so later
            ' measures fall through to the other branches.
            Dim distinctbyHeirarcies As Boolean = False
            Dim lastgoodmeasurerow As String = ""
            Dim chier As CPHeirarchy


            ' For each parser hierarchy, the first parser object with the same hierarchy unique
            ' name decides what is added. Continue For moves on to the next object when one can't
            ' be resolved, and Exit For stops after one is added. So each parser hierarchy adds at
            ' most one entry, in parser order.
            If ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then
                For Each p As ParserHeirarchy In mvarParserHeirarchies
                    For Each o In mvarParserObjects
                        If o.HierarchyUniqueName = p.UniqueName Then

                            ' A Heirarchy is used as it is, the first Measure gives its own
                            ' Heirarchy, other IHierarchy objects give theirs, and anything else
                            ' is skipped.
                            If o.ServerObject.GetType IsNot GetType(Heirarchy) Then
                                If o.ServerObject.GetType Is GetType(Measure) AndAlso distinctbyHeirarcies = False Then
                                    h = CType(o.ServerObject, Measure).Heirarchy
                                    distinctbyHeirarcies = True

                                ElseIf TypeOf (o.ServerObject) Is IHierarchy Then
                                    h = DirectCast(o.ServerObject, IHierarchy).Heirarchy
                                Else
                                    Continue For
                                End If
                            Else
                                h = CType(o.ServerObject, Heirarchy)
                            End If
                            chier = New CPHeirarchy(h)
                            HeirarchiesColumns.Add(chier)
                            Exit For
                        End If
                    Next
                Next
            ElseIf ParserAxisIndex = ParserAxisIndex.AxisIndexRows Then

                ' The row path accepts only Heirarchy objects and the first Measure, and it also
                ' sets AllifAllthere when that measure is met.
                For Each p As ParserHeirarchy In mvarParserHeirarchies
                    For Each o In mvarParserObjects
                        If o.HierarchyUniqueName = p.UniqueName Then

                            If o.ServerObject.GetType IsNot GetType(Heirarchy) Then
                                If o.ServerObject.GetType Is GetType(Measure) AndAlso distinctbyHeirarcies = False Then

                                    h = CType(o.ServerObject, Measure).Heirarchy
                                    distinctbyHeirarcies = True
                                    AllifAllthere = True
                                Else
                                    Continue For
                                End If
                            Else
                                h = CType(o.ServerObject, Heirarchy)
                            End If
                            chier = New CPHeirarchy(h)
                            heirarchiesRows.Add(chier)
                            Exit For
                        End If
                    Next
                Next
            End If

            ' Runs for the column axis and also for an undefined axis, but only the column axis
            ' returns from inside this block.
            If ParserAxisIndex <> ParserAxisIndex.AxisIndexRows Then
                lastgoodmeasurerow = ""
                Dim i As Int32 = 0
                For Each chier In HeirarchiesColumns


                    ' icount tracks the index of the current hierarchy in HeirarchiesColumns, so
                    ' it is increased even for hierarchies with no pivot selection.
                    If PivotHcolumns.ContainsKey(chier.UniqueName.ToUpper) = False Then
                        icount += 1
                        Continue For
                    End If
                    h = chier.Heirarchy
                    oHierarchy = PivotHcolumns(chier.UniqueName.ToUpper)

                    ' A measure hierarchy opens a brace that collects the active measures, while
                    ' other hierarchies start from the children of their All member.
                    If h.IsMeasureHierarchy Then
                        strAllelements = "{"
                    Else
                        strAllelements = "Hierarchize(DrillDownLevel(" & h.AllMember & "), POST)"
                    End If

                    ocount = 0
                    ' Level 0 is skipped. For a non-measure hierarchy with four levels, ocount is
                    ' 3 and levels 1 to 3 are visited. A measure hierarchy makes a single pass,
                    ' keyed by its own unique name.
                    If h.IsMeasureHierarchy Then
                        ocount = 1
                    Else
                        ocount = h.Levels.Count - 1
                    End If
                    Dim sOneLevel As String = ""
                    Dim hasmatched As Boolean = False
                    Dim has2ndmatched As Boolean = False
                    level = 0 : olevel = 0
                    ' level takes the Depth of the first level that has selection entries, and
                    ' olevel the Depth of the last other such level. olevel stays 0 when fewer
                    ' than two levels match.
                    For Each l In h.Levels
                        If oHierarchy.ContainsKey(l.UniqueName.ToUpper) Then
                            If hasmatched = False Then
                                level = l.Depth
                                hasmatched = True
                            Else
                                olevel = l.Depth
                            End If
                        End If
                    Next
                    For i = 1 To ocount
                        If h.IsMeasureHierarchy Then

                            sOneLevel = h.UniqueName.ToUpper
                        Else
                            sOneLevel = h.Levels(i).UniqueName.ToUpper
                        End If


                        ' A level with no entries that lies before the deepest selected level is
                        ' drilled whole, so members chosen further down can still be reached. For
                        ' example, with olevel 3 and no entry for level 2, pass i = 2 wraps the
                        ' set in one more DrillDownLevel.
                        If Not oHierarchy.ContainsKey(sOneLevel) Then

                            If i < olevel Then
                                strAllelements = "DrillDownLevel(" & vbCrLf & strAllelements & vbCrLf & ")"

                            End If
                            Continue For
                        End If
                        d = oHierarchy.Item(sOneLevel)

                        selement = ""

                        For Each k In d
                            ' Each active key is added to the drill list. When this hierarchy and
                            ' the next are both non-measure, a footer clause also removes cells
                            ' where this member is current while the next hierarchy is not at its
                            ' All member.
                            If k.Value = "active" Then
                                selement &= k.Key & ", "

                                If Not h.IsMeasureHierarchy AndAlso icount + 1 <= HeirarchiesColumns.Count - 1 Then


                                    'If the next one is active, and this is the last one active
                                    'DO NOT JOIN WITH SECOND IF IT HAPPENS THE SAME IN FIRST
                                    If Not HeirarchiesColumns(icount + 1).Heirarchy.IsMeasureHierarchy Then
                                        sfooter &= vbCrLf & "AND NOT(" & vbCrLf & h.UniqueName & ".CurrentMember IS " & k.Key & "AND NOT" & vbCrLf & HeirarchiesColumns(icount + 1).UniqueName & ".CurrentMember IS " & HeirarchiesColumns(icount + 1).Heirarchy.AllMember & ")"
                                    End If
                                End If

                            End If



                        Next

                        ' Removes the trailing ", " left by the loop, but only when the text is
                        ' longer than three characters.
                        If selement.Length > 3 Then
                            selement = selement.Substring(0, selement.Length - 2)
                        End If

                        ' A non-measure hierarchy drills the chosen members one level deeper and
                        ' reorders with POST; for example, active A and B give
                        ' Hierarchize(DrillDownMember(prev, {A, B}), POST). A measure hierarchy
                        ' closes the brace, giving {m1, m2}, and keeps that set for the difference
                        ' tuple.
                        If Not String.IsNullOrEmpty(selement) AndAlso Not h.IsMeasureHierarchy Then
                            strAllelements = "Hierarchize(DrillDownMember(" & strAllelements & "," & vbCrLf & "{" & selement & "}" & vbCrLf & "), POST)"
                        ElseIf Not String.IsNullOrEmpty(selement) Then
                            strAllelements &= selement & "}"
                            lastgoodmeasurerow = strAllelements
                        End If

                    Next
                    dimcolumns.Add(strAllelements)
                    icount += 1
                    ' sDifference gathers one item per hierarchy for the tuple unioned after
                    ' filtering: the last measure set for a measure hierarchy, and the All member
                    ' otherwise.
                    If h.IsMeasureHierarchy Then
                        sDifference &= lastgoodmeasurerow & ", "
                    Else

                        sDifference &= h.AllMember & ", "
                    End If
                Next
                ' Drops the final ", " so the text can sit inside a tuple's parentheses.
                If sDifference.Length > 3 Then
                    sDifference = sDifference.Substring(0, sDifference.Length - 2)
                End If

                ' The first filter condition is that the first column hierarchy is at its All
                ' member, and it stays empty when that hierarchy holds measures.
                If Not HeirarchiesColumns(0).Heirarchy.IsMeasureHierarchy Then
                    svseperator = HeirarchiesColumns(0).UniqueName & ".CurrentMember IS " & HeirarchiesColumns(0).Heirarchy.AllMember
                End If
                Dim svseperator2 As String = ""
                ' Checks neighbouring pairs from index 1 and skips any pair that includes a
                ' measure hierarchy. Each qualifying pair replaces svseperator2, so only the last
                ' one is kept; with A, B, C, D, both (B, C) and (C, D) qualify, and (C, D) is
                ' used.
                For i = 1 To HeirarchiesColumns.Count - 1
                    If i + 1 <= HeirarchiesColumns.Count - 1 Then
                        If HeirarchiesColumns(i).Heirarchy.IsMeasureHierarchy Or HeirarchiesColumns(i + 1).Heirarchy.IsMeasureHierarchy Then
                            Continue For
                        Else
                            svseperator2 = "AND NOT (" & vbCrLf & HeirarchiesColumns(i).UniqueName & ".CurrentMember IS " & HeirarchiesColumns(i).Heirarchy.AllMember & "AND NOT " & vbCrLf & HeirarchiesColumns(i + 1).UniqueName & ".CurrentMember IS" & HeirarchiesColumns(i + 1).Heirarchy.AllMember & ")"
                        End If
                    End If
                Next
                ' When there is no first condition, the leading "AND NOT" is cut so the pair
                ' clause follows the filter's "NOT " directly.
                If Not String.IsNullOrEmpty(svseperator) Then

                ElseIf svseperator2.StartsWith("AND NOT") Then
                    svseperator2 = svseperator2.Substring(7, svseperator2.Length - 7)

                End If
                sLevelElements = ""
                If dimcolumns.Count > 0 Then
                    ' One set is used as it is and two are CrossJoined. More than two are folded
                    ' from the left, so X, Y and Z give CrossJoin(CrossJoin(X, Y), Z).
                    If dimcolumns.Count = 1 Then
                        sLevelElements = vbCrLf & dimcolumns(0)
                    ElseIf dimcolumns.Count = 2 Then
                        sLevelElements = "CrossJoin(" & vbCrLf & dimcolumns(0) & vbCrLf & "," & vbCrLf & dimcolumns(1) & vbCrLf & ")"
                    ElseIf dimcolumns.Count > 2 Then

                        sLevelElements = ""
                        Dim srs2 As String = vbCrLf & "CrossJoin(" & vbCrLf & dimcolumns(0) & vbCrLf & ", " & vbCrLf & dimcolumns(1) & vbCrLf & ")"
                        For i2 = 2 To dimcolumns.Count - 1
                            srs2 = vbCrLf & "CrossJoin(" & srs2 & "," & dimcolumns(i2) & vbCrLf & ")"
                        Next
                        ' scolumns is still empty on this path, so only the nested CrossJoin
                        ' remains.
                        sLevelElements = scolumns & srs2
                    End If
                    ' No filter is added when the axis is a single measure hierarchy or no
                    ' condition text was built. Otherwise, Filter drops cells where the first
                    ' hierarchy is at All, plus the footer combinations, and Union adds back the
                    ' single sDifference tuple.
                    If (HeirarchiesColumns.Count = 1 AndAlso HeirarchiesColumns(0).Heirarchy.IsMeasureHierarchy = True) OrElse (String.IsNullOrEmpty(svseperator) AndAlso String.IsNullOrEmpty(svseperator2) AndAlso String.IsNullOrEmpty(sfooter)) Then
                    Else
                        sLevelElements = "Union" & vbCrLf & "(" & vbCrLf & "Filter(" & vbCrLf & sLevelElements & "," & vbCrLf & "NOT " & svseperator & vbCrLf & svseperator2 & vbCrLf & sfooter & "), (" & sDifference & "))"
                    End If
                    scolumns = sLevelElements
                End If

                If ParserAxisIndex = ParserAxisIndex.AxisIndexColumns Then

                    Return scolumns
                End If
            End If


            ' The row path starts with fresh selection state, reads PivotHrows, and collects its
            ' pair clauses in sheader.
            oHierarchy = New Dictionary(Of String, Dictionary(Of String, String))
            d = New Dictionary(Of String, String)
            For Each chier In heirarchiesRows

                ' iDimRows is increased even for skipped hierarchies, so it stays equal to the
                ' current index.
                If PivotHrows.ContainsKey(chier.UniqueName.ToUpper) = False Then
                    iDimRows += 1
                    Continue For
                End If
                h = chier.Heirarchy
                oHierarchy = PivotHrows(chier.UniqueName.ToUpper)

                ' Unlike the column path, rows start from DrillDownLevel of the All member without
                ' Hierarchize, whatever AllifAllthere holds.
                If h.IsMeasureHierarchy Then
                    strAllelements = "{"
                Else
                    If AllifAllthere Then
                        strAllelements = "DrillDownLevel(" & h.AllMember & ")"
                    Else
                        strAllelements = "DrillDownLevel(" & h.AllMember & ")"
                    End If

                End If



                ' Counts levels the same way as the column path, skipping level 0 and making one
                ' pass for measures.
                ocount = 0
                If h.IsMeasureHierarchy Then
                    ocount = 1
                Else
                    ocount = h.Levels.Count - 1
                End If
                Dim sOneLevel As String = ""
                Dim hasmatched As Boolean = False
                Dim has2ndmatched As Boolean = False
                level = 0 : olevel = 0
                ' Finds the depths of the first and last selected levels; the last one drives the
                ' extra drilling below.
                For Each l In h.Levels
                    If oHierarchy.ContainsKey(l.UniqueName.ToUpper) Then
                        If hasmatched = False Then
                            level = l.Depth
                            hasmatched = True
                        Else
                            olevel = l.Depth
                        End If
                    End If
                Next
                For i = 1 To ocount
                    If h.IsMeasureHierarchy Then

                        sOneLevel = h.UniqueName.ToUpper
                    Else
                        sOneLevel = h.Levels(i).UniqueName.ToUpper
                    End If


                    ' A level with no entries before the deepest selected level is drilled whole,
                    ' as in the column path.
                    If Not oHierarchy.ContainsKey(sOneLevel) Then

                        If i < olevel Then

                            strAllelements = "DrillDownLevel(" & vbCrLf & strAllelements & vbCrLf & ")"
                        End If
                        Continue For
                    End If
                    d = oHierarchy.Item(sOneLevel)

                    selement = ""

                    For Each k In d
                        If k.Value = "active" Then
                            selement &= k.Key & ", "

                            ' iDimRows counts every row hierarchy visited, so it is the index of
                            ' the current one in heirarchiesRows and the next hierarchy checked is
                            ' the one after it.
                            If Not h.IsMeasureHierarchy AndAlso iDimRows + 1 <= heirarchiesRows.Count - 1 Then


                                'If the next one is active, and this is the last one active
                                'DO NOT JOIN WITH SECOND IF IT HAPPENS THE SAME IN FIRST
                                If Not heirarchiesRows(iDimRows + 1).Heirarchy.IsMeasureHierarchy Then
                                    sheader &= vbCrLf & "AND NOT(" & vbCrLf & h.UniqueName & ".CurrentMember IS " & k.Key & " AND NOT " & vbCrLf & heirarchiesRows(iDimRows + 1).UniqueName & ".CurrentMember IS " & heirarchiesRows(iDimRows + 1).Heirarchy.AllMember & ")"
                                End If
                            End If

                        End If



                    Next

                    ' Removes the trailing separator under the same three-character rule as the
                    ' columns.
                    If selement.Length > 3 Then
                        selement = selement.Substring(0, selement.Length - 2)
                    End If

                    ' Non-measure rows drill the chosen members with DrillDownMember and no
                    ' Hierarchize. Measures close the brace as in the column path.
                    If Not String.IsNullOrEmpty(selement) AndAlso Not h.IsMeasureHierarchy Then
                        If AllifAllthere Then

                            strAllelements = "DrillDownMember(" & strAllelements & "," & vbCrLf & "{" & selement & "}" & vbCrLf & ")"
                        Else
                            strAllelements = "DrillDownMember(" & strAllelements & "," & vbCrLf & "{" & selement & "}" & vbCrLf & ")"
                        End If

                    ElseIf Not String.IsNullOrEmpty(selement) Then
                        strAllelements &= selement & "}"
                        lastgoodmeasurerow = strAllelements

                    End If

                Next
                ' srs is the row counterpart of sDifference: the last measure set or the All
                ' member for each hierarchy.
                dimrows.Add(strAllelements)
                iDimRows += 1
                If h.IsMeasureHierarchy Then
                    srs &= lastgoodmeasurerow & ", "
                Else

                    srs &= h.AllMember & ", "
                End If
            Next
            If srs.Length > 3 Then
                srs = srs.Substring(0, srs.Length - 2)
            End If

            ' The first row hierarchy supplies the first filter condition unless it holds
            ' measures.
            If Not heirarchiesRows(0).Heirarchy.IsMeasureHierarchy Then
                svseperatorrows = heirarchiesRows(0).UniqueName & ".CurrentMember IS " & heirarchiesRows(0).Heirarchy.AllMember
            End If
            Dim svseperator2rows As String = ""

            ' Uses the same neighbouring-pair rule as the columns, where only the last pair of
            ' non-measure hierarchies is kept.
            For i = 1 To heirarchiesRows.Count - 1
                If i + 1 <= heirarchiesRows.Count - 1 Then
                    If heirarchiesRows(i).Heirarchy.IsMeasureHierarchy Or heirarchiesRows(i + 1).Heirarchy.IsMeasureHierarchy Then
                        Continue For
                    Else
                        svseperator2rows = "AND NOT (" & vbCrLf & heirarchiesRows(i).UniqueName & ".CurrentMember IS " & heirarchiesRows(i).Heirarchy.AllMember & "AND NOT " & vbCrLf & heirarchiesRows(i + 1).UniqueName & ".CurrentMember IS" & heirarchiesRows(i + 1).Heirarchy.AllMember & ")"
                    End If
                End If
            Next
            ' Cuts the leading "AND NOT" when there is no first row condition for it to follow.
            If Not String.IsNullOrEmpty(svseperatorrows) Then
            ElseIf svseperator2rows.StartsWith("AND NOT") Then
                svseperator2rows = svseperator2rows.Substring(7, svseperator2rows.Length - 7)

            End If

            srows = ""

            If dimrows.Count > 0 Then
                ' Combines the row sets with the same left-folded CrossJoin as the columns.
                If dimrows.Count = 1 Then
                    srows = vbCrLf & dimrows(0)

                ElseIf dimrows.Count = 2 Then
                    srows = "CrossJoin(" & vbCrLf & dimrows(0) & vbCrLf & "," & vbCrLf & dimrows(1) & vbCrLf & ")"
                ElseIf dimrows.Count > 2 Then
                    srows = ""
                    Dim srs2 As String = vbCrLf & "CrossJoin(" & vbCrLf & dimrows(0) & vbCrLf & ", " & vbCrLf & dimrows(1) & vbCrLf & ")"
                    For i2 = 2 To dimrows.Count - 1
                        srs2 = vbCrLf & "CrossJoin(" & srs2 & "," & dimrows(i2) & vbCrLf & ")"
                    Next
                    ' scolumns is put in front here, and it is non-empty only if the column block
                    ' built a set earlier in this same call.
                    srows = scolumns & srs2
                End If

                ' The row set is filtered with sheader and unioned with the srs tuple under the
                ' same rule as the columns.
                If (heirarchiesRows.Count = 1 AndAlso heirarchiesRows(0).Heirarchy.IsMeasureHierarchy) OrElse (String.IsNullOrEmpty(svseperatorrows) AndAlso String.IsNullOrEmpty(svseperator2rows) AndAlso String.IsNullOrEmpty(sheader)) Then
                Else
                    srows = "Union" & vbCrLf & "(" & vbCrLf & "Filter(" & vbCrLf & srows & "," & vbCrLf & "NOT " & svseperatorrows & vbCrLf & svseperator2rows & vbCrLf & sheader & "), (" & srs & "))"
                End If
            End If
            ' On the row axis, this is the only value returned.
            Return srows
        Catch ex As Exception

        End Try

    End Function
#End Region

End Class
