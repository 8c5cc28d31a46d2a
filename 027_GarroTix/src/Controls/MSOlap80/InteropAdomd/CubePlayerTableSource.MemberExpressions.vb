' Resolves a measure picked from a query result into a server Measure. A measure already on the
' current cube is returned as is. For a calculated measure, the caption, format string, solve
' order and definition are read from the WITH clause, which is rebuilt into MDX text and parsed
' again. Recursive walkers go down the parsed expression tree and put trimmed member texts into a
' CPStrings list without duplicates. They follow function arguments and the NextExpression chain
' until they reach a SELECT expression. QueryMeasureToServerMeasure uses the shorter walker to
' list the members a calculated measure depends on, and the walkers share no state beyond the list
' passed to them.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.CP3.Expressions
Imports GarroTix.Strings

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle


#Region "Popravka pri ExtractMeasureRelatedServerMeasures"

        '==========================================================================
        'Overload-ovan soodvetniot na ova privaten metod od InteropAdomdParser-ot, 
        'za pobrzo ekstraktirawe na merka od member upit dobien od izborot na 
        'user-ot reporter-ot. 
        'Logikata e malku izmenana zatoa sto saka da najde samo ime na
        'merka, a ne i site merki vo osnovata od koja e napravena izvedenata 
        'merka... Bara samo ime na merka...ne i tocki niti nesto tipko...
        Private Sub MemberExpression(ByRef myExpression As Expression, ByRef wmNames As CPStrings)
            ' The test compares exact types, so a subclass of MemberExpression is not collected
            ' here. Each text is added only once, so a member named twice in a formula appears a
            ' single time.
            If myExpression.GetType Is GetType(MemberExpression) Then
                If Not wmNames.Contains(myExpression.Expression.Trim) Then
                    wmNames.Add(myExpression.Expression.Trim)
                End If
            End If

            ' A node with arguments is walked through its arguments only and its own
            ' NextExpression is not followed. Any other node passes the walk on along
            ' NextExpression.
            If myExpression.GetType Is GetType(ExpressionWithArguments) Then
                Dim ewargs As ExpressionWithArguments = CType(myExpression, ExpressionWithArguments)

                For Each expr As Expression In ewargs.Arguments
                    MemberExpression(expr, wmNames)
                Next
            Else
                ' Stopping at a SelectExpression keeps members from the SELECT part of the
                ' document out of the list. Recursion depth grows with the length of the chain.
                If Not myExpression.NextExpression Is Nothing AndAlso Not myExpression.NextExpression.GetType() Is GetType(SelectExpression) Then
                    MemberExpression(myExpression.NextExpression, wmNames)
                End If
            End If
        End Sub
        '==========================================================================
        'Prosiren MemberExpression metod
        'Dodadeno e zosto: ZA IZVEDENI MERKI so IIF ILI CASE funkcija
        'Metodot gi zema i WordExpression-ite spomnati vo member upitot,
        'metodot MemberExpression gi dodava samo MemberExpressions.
        Private Sub MemberExpression_prosireni(ByRef myExpression As Expression, ByRef wmNames As CPStrings)
            ' WordExpression nodes are collected next to MemberExpression nodes, so the list can
            ' hold plain word tokens as well as member references.
            If myExpression.GetType Is GetType(MemberExpression) Or myExpression.GetType Is GetType(WordExpression) Then
                If Not wmNames.Contains(myExpression.Expression.Trim) Then
                    wmNames.Add(myExpression.Expression.Trim)
                End If
            End If

            ' Branching is the same as in MemberExpression; only the collected node types differ.
            If myExpression.GetType Is GetType(ExpressionWithArguments) Then
                Dim ewargs As ExpressionWithArguments = CType(myExpression, ExpressionWithArguments)

                For Each expr As Expression In ewargs.Arguments
                    MemberExpression_prosireni(expr, wmNames)
                Next
            Else
                If Not myExpression.NextExpression Is Nothing AndAlso Not myExpression.NextExpression.GetType() Is GetType(SelectExpression) Then
                    MemberExpression_prosireni(myExpression.NextExpression, wmNames)
                End If
            End If
        End Sub
        '==========================================================================
        'Dodadeni nekolku uslovi kade se naoga MemberExpression,
        'WithMemberExpression ili WithSetExpression.
        'Ne se prodolzuva vo sledniot WithMemberExpression ili WithSetExpression
        'od WITH clause-ot, za da ne se dodadat memberi od definicija na druga merka.
        Private Sub MemberExpression_skraceni(ByRef myExpression As Expression, ByRef wmNames As CPStrings)
            ' As in the other walkers, the type test is exact and the name is trimmed before the
            ' duplicate check.
            If myExpression.GetType Is GetType(MemberExpression) Then
                If Not wmNames.Contains(myExpression.Expression.Trim) Then
                    wmNames.Add(myExpression.Expression.Trim)
                End If
            End If

            If myExpression.GetType Is GetType(ExpressionWithArguments) Then
                Dim ewargs As ExpressionWithArguments = CType(myExpression, ExpressionWithArguments)

                For Each expr As Expression In ewargs.Arguments
                    MemberExpression_skraceni(expr, wmNames)
                Next
            Else
                ' Besides SELECT, the chain also stops at the next WITH MEMBER or WITH SET node.
                ' Starting from one definition, names from a following definition are therefore
                ' never reached through NextExpression.
                If Not myExpression.NextExpression Is Nothing AndAlso Not myExpression.NextExpression.GetType() Is GetType(SelectExpression) _
                    AndAlso Not myExpression.NextExpression.GetType() Is GetType(WithMemberExpression) _
                    AndAlso Not myExpression.NextExpression.GetType() Is GetType(WithSetExpression) Then
                    MemberExpression_skraceni(myExpression.NextExpression, wmNames)
                End If
            End If
        End Sub
        '==========================================================================
        Private Sub MembersExpressions(ByRef wme As WithMemberExpression, ByRef wmNames As CPStrings)
            Dim formulaToUse As String
            'FormulaExpression = NameExpression AS MemberPropertiesExpression
            'cuvanje na FORMULATA sto ja predava parser-ot vo WITH clause-ot.
            Dim we As QuotedFunctionExpression = DirectCast(wme.FormulaExpression, QuotedFunctionExpression)
            ' The DirectCast above raises InvalidCastException when FormulaExpression is not a
            ' QuotedFunctionExpression, so wme must carry a quoted formula.
            formulaToUse = we.Expression

            ' Each formula argument is told apart by exact type as VirtualFunctionExpression or
            ' FunctionExpression, and its FunctionArguments are iterated; other argument types are
            ' passed over.
            For Each expr As Expression In we.Arguments
                If expr.GetType Is GetType(VirtualFunctionExpression) Then
                    Dim vfex As VirtualFunctionExpression = DirectCast(expr, VirtualFunctionExpression)
                    Dim x As Expression
                    For Each x In vfex.FunctionArguments
                    Next
                ElseIf expr.GetType Is GetType(FunctionExpression) Then
                    Dim fx As FunctionExpression = DirectCast(expr, FunctionExpression)
                    Dim x As Expression
                    For Each x In fx.FunctionArguments
                    Next
                End If
            Next

        End Sub
        '==========================================================================
        Private Function QueryMeasureToServerMeasure(ByVal qm As QueryMeasure) As Measure
            ' The fallback Measure is built before the lookup, in the cube's measure group with
            ' cube scope. It is dropped whenever a cube measure matches.
            Dim QMeasure As Measure = New Measure(mvarCurrentCube.Measures.CPMeasureGroup, MeasureScopeEnum.Cube)

            ' When the measures level exposes default measure groups, only measures in those
            ' groups are searched; otherwise the flat Measures collection is searched. The first
            ' measure whose UniqueName equals qm.MeasureName is returned unchanged.
            If Not mvarCurrentCube.MeasureGroups Is Nothing AndAlso Not mvarCurrentCube.Measures Is Nothing AndAlso _
              Not mvarCurrentCube.Measures.Level Is Nothing AndAlso Not mvarCurrentCube.Measures.Level.DefaultMeasureGroups Is Nothing Then

                For Each mg As CPMeasureGroup In mvarCurrentCube.Measures.Level.DefaultMeasureGroups
                    For Each m As Measure In mg.Measures
                        If m.UniqueName = qm.MeasureName Then Return m
                    Next
                Next
            Else
                For Each m As Measure In mvarCurrentCube.Measures
                    If m.UniqueName = qm.MeasureName Then Return m
                Next
            End If

            ' This point is reached only when no cube measure has this unique name. The query's
            ' caption and format string are defaults that a WITH MEMBER definition may override
            ' below.
            QMeasure.UniqueName = qm.MeasureName
            QMeasure.Caption = qm.MeasureCaption

            QMeasure.FormatString = qm.FormatStringToUse

            '=====================================================================================
            'Koga merkata sto ja vrakjam e izvedena merka, se cita nejzinata definicija
            'od WITH clause-ot na upitot.
            '=====================================================================================
            Dim qwm As String = QueryTableResult.QueryWithMembers(qm.MeasureName).Expression
            ' Gluing the stored clauses back into one statement lets the parser expose the WITH
            ' items as a single WithExpression.
            Dim mdxde As String = "WITH " & QueryTableResult.WithClause & " SELECT " & QueryTableResult.SelectClause & QueryTableResult.FromClause

            Dim mdx As MDXDocumentExpression = New MDXDocumentExpression
            Dim cplista As CPStrings = New CPStrings

            Dim wmNames As CPStrings = New CPStrings              'za shranuvanje imiwa na merki od WITH

            '=====================================================================================
            Dim flagwmember As Boolean = False
            Dim locmemberstart As Integer = -1
            ' After parsing, WithExpression is cast to ExpressionWithArguments, whose arguments
            ' are the separate WITH MEMBER and WITH SET definitions.
            mdx.Load(mdxde)

            'ja zema linijata od WITH clause-ot sto go sodrzi imeto na memberot
            'i gi zema site clenovi koi treba da gi proveri, do SELECT clause-ot.
            For Each ex As Expression In DirectCast(mdx.WithExpression, ExpressionWithArguments).Arguments
                If ex.GetType Is GetType(WithMemberExpression) Then
                    ' Names are compared trimmed and upper-cased, so " [Measures].[Profit] "
                    ' matches "[MEASURES].[PROFIT]".
                    If DirectCast(ex, WithMemberExpression).NameExpression.Expression.Trim.ToUpper = qm.MeasureName.Trim.ToUpper Then
                        flagwmember = True
                        locmemberstart = DirectCast(ex, Expression).Start

                        For Each mex As Expression In DirectCast(ex, WithMemberExpression).Arguments
                            ' The definition text comes from the quoted-formula argument. The
                            ' member properties are scanned once for each quoted formula found.
                            If mex.GetType Is GetType(QuotedFunctionExpression) Then
                                QMeasure.MemberExpression = (DirectCast(mex, QuotedFunctionExpression).Expression)
                                For Each mepex As Expression In DirectCast(ex, WithMemberExpression).MemberPropertiesExpression.Arguments
                                    If mepex.GetType Is GetType(VirtualFunctionExpression) Then
                                        ' A property is recognized by the text of its first
                                        ' function argument, and its value is read from
                                        ' Arguments(4), so every such property node needs at least
                                        ' five arguments.
                                        If DirectCast(mepex, VirtualFunctionExpression).FunctionArguments(0).Expression.Trim.ToUpper = "FORMAT_STRING" Then
                                            QMeasure.FormatString = (DirectCast(mepex, VirtualFunctionExpression).Arguments(4).Expression)
                                            'Ja trgnuvame eventualnata apostrof od format string-ot
                                            QMeasure.FormatString = QMeasure.FormatString.Trim
                                            ' Example: "'#,##0'" loses one apostrophe at each end
                                            ' and becomes "#,##0". A lone "'" becomes empty at the
                                            ' first step, and the end check then finds nothing.
                                            If QMeasure.FormatString.StartsWith("'") Then
                                                QMeasure.FormatString = QMeasure.FormatString.Substring(1, QMeasure.FormatString.Length - 1)
                                            End If
                                            If QMeasure.FormatString.EndsWith("'") Then
                                                QMeasure.FormatString = QMeasure.FormatString.Substring(0, QMeasure.FormatString.Length - 1)
                                            End If
                                        ElseIf DirectCast(mepex, VirtualFunctionExpression).FunctionArguments(0).Expression.Trim.ToUpper = "SOLVE_ORDER" Then
                                            ' The solve order text is taken as it is, without
                                            ' trimming.
                                            QMeasure.SolveOrder = (DirectCast(mepex, VirtualFunctionExpression).Arguments(4).Expression)
                                        End If
                                    End If
                                Next
                            End If
                        Next
                        ' ExtractMeasureRelatedServerMeasures gets the filled-in measure and its
                        ' result replaces QMeasure. The loop stops at the first matching WITH
                        ' MEMBER.
                        QMeasure = ExtractMeasureRelatedServerMeasures(QMeasure)
                        Exit For
                    End If
                ElseIf ex.GetType Is GetType(WithSetExpression) Then
                    ' A WITH SET with the same name only records its flag and start position; no
                    ' measure properties are copied from it.
                    If DirectCast(ex, WithSetExpression).NameExpression.Expression.Trim.ToUpper = qm.MeasureName.Trim.ToUpper Then
                        flagwmember = True
                        locmemberstart = DirectCast(ex, Expression).Start
                        Exit For
                    End If
                End If
            Next
            '=====================================================================================
            'Lokalni promenlivi za zavisnite merki od member upitot.
            Dim localwmnames As CPStrings = New CPStrings

            ' This second pass reaches its body only for a WITH MEMBER with the measure's name,
            ' and the body returns. So only the first such definition is used, and the code after
            ' the loop runs only when none exists.
            For Each plex As Expression In DirectCast(mdx.WithExpression, ExpressionWithArguments).Arguments
                If Not (plex.GetType() Is GetType(WithMemberExpression)) Then Continue For
                If DirectCast(plex, WithMemberExpression).NameExpression.Expression.Trim.ToUpper <> qm.MeasureName.Trim.ToUpper Then Continue For
                ' The whole WITH MEMBER text replaces any earlier value.
                QMeasure.TupleWithMemberExpressionMDX = CType(plex, WithMemberExpression).Expression

                '=========================================================
                'Cela funkcija IIF [DimensionName].CURRENTMEMBER IN ([MeasureName], [MeasureName]) IIF(..., 0 , [MeasureName]) 
                '=========================================================
                MemberExpression_skraceni(DirectCast(plex, Expression), wmNames)
                ' The shared list wmNames is filled by walking this member's own definition up to
                ' the next WITH definition. The extended walk over this member's own definition
                ' fills localwmnames.
                MemberExpression_prosireni(DirectCast(plex, Expression), localwmnames)

                ' wmNames is new for each call, so TupleDependentMembers gets only the names found
                ' from this definition, trimmed once more.
                For Each ms As String In wmNames
                    QMeasure.TupleDependentMembers.Add(ms.Trim)
                Next

                'Za merki vo IIF funkcija... 
                QMeasure.IsItTuple = True
                Return QMeasure
            Next
            '------------------------------------------------

            Dim vgtwm As String = ""

            ' For each name in cplista, every WITH MEMBER text with that name is appended and
            ' followed by "| ".
            For Each mnn As String In cplista
                For Each plex As Expression In DirectCast(mdx.WithExpression, ExpressionWithArguments).Arguments
                    If Not plex.GetType() Is GetType(WithMemberExpression) Then Continue For
                    If DirectCast(plex, WithMemberExpression).NameExpression.Expression.Trim.ToUpper <> mnn.Trim.ToUpper Then Continue For
                    vgtwm = vgtwm & ((CType(plex, WithMemberExpression)).Expression.Trim) & "| "
                Next
            Next

            ' The trailing "| " is cut off, then every remaining bar becomes a line break.
            ' Definitions A and B give "A| B| ", which becomes "A| B" and then "A", newline, " B".
            ' A bar inside a definition is also turned into a line break.
            If vgtwm.Length > 2 Then vgtwm = vgtwm.Substring(0, vgtwm.Length - 2)
            vgtwm = vgtwm.Replace("|", ControlChars.NewLine)
            QMeasure.TupleWithMemberExpressionMDX = vgtwm
            ' IsItTuple is False on this path and True on the return inside the loop above, which
            ' tells the two outcomes apart.
            QMeasure.IsItTuple = False


            Return QMeasure

        End Function
        '==========================================================================

#End Region

    End Class
End Namespace
