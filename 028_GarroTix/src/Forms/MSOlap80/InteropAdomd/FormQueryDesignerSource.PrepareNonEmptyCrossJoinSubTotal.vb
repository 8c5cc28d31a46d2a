' Builds an MDX query that cross joins the designer's columns and rows with a subtotal section,
' then publishes it to the editor and designer and may execute it. The layout is read from the
' column, row, filter and measure data sources in three variants. The "for save" collections go to
' the designer, the "With" collections supply hidden WITH members, and the original collections
' are parsed into SELECT, WITH, WHERE and FROM text. Layouts without a column axis are handed to
' OnPrepareNonEmptyNoColumns. The pieces are joined with "|" separators and passed through
' CommonRoutines.OptimizeMdxCommand before the result is stored.
Imports System
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "  --  Tabovi i njihova vrednost  --  "

#End Region

#Region "  --  Membera za rad  --  "

    'Member Property

#End Region

#Region "  --  Methods  --  "

#Region "  --  Override's  --  "

#Region "  --  Prepare  --  "

    ''' <summary>
    ''' Reads state from the four data sources and both function selectors, and writes
    ''' QueryEditorSource.MdxCommand and mvarQueryDesigner.MdxCommand. It returns early in two
    ''' cases: when a no-column layout is delegated to another method, and when extracting a
    ''' function's WITH expression throws.
    ''' </summary>
    Protected Overridable Sub OnPrepareNonEmptyCrossJoinSubTotal()
        Dim mdx As String

        Dim objectsColumn As ParserObjects
        Dim objectsRow As ParserObjects
        Dim objectsMeasure As ParserObjects
        Dim objectsFilter As ParserObjects

        ' The "With" collections are used only at the end, where WithFromHidenWithMembers turns
        ' them into hidden WITH members.
        Dim objectsColumnWith As ParserObjects
        Dim objectsRowWith As ParserObjects
        Dim objectsFilterWith As ParserObjects
        Dim objectsMeasureWith As ParserObjects

        Dim objectsFunctionRowOriginal As ParserFunctions
        Dim objectsFunctionColumnOriginal As ParserFunctions

        Dim memberPropertiesRowOriginal As ParserMemberProperties
        Dim memberPropertiesColumnOriginal As ParserMemberProperties

        Dim filterMember As ParserFilterMember
        Dim filterMembers As ParserFilterMembers

        ' The original collections are the ones that get parsed. Measures and member-property
        ' objects are later added to the column or row collection here.
        Dim objectsColumnOriginal As ParserObjects
        Dim objectsRowOriginal As ParserObjects
        Dim objectsFilterOriginal As ParserObjects
        Dim objectsMeasureOriginal As ParserObjects

        Dim parser As ParserDesigner
        Dim parserObject As ParserObject

        Dim withMemberPropertyClause As String
        Dim withMemberClause As String
        Dim withSetClause As String
        Dim fromClause As String
        Dim whereClause As String
        Dim newQueryInnerCLause As String

        Dim withDimensions As String

        ' Every clause accumulator starts empty, so later tests against "" mean that no part
        ' produced that clause.
        mdx = ""
        withDimensions = ""
        withMemberClause = ""
        withSetClause = ""
        fromClause = ""
        whereClause = ""
        newQueryInnerCLause = ""

        ' Receives the second piece of the row axis subtotal command. It is appended to the WITH
        ' section only when that piece was found.
        Dim meSubTotal As String
        meSubTotal = ""

        Dim pomMD As Integer

        With mvarMemberPropertyDimensionSource
            ' The count returned by ArrangeMemberProperties is used only in the tab title. For
            ' example, a return of 3 gives the member properties caption, then " (3) ", then the
            ' items caption.
            pomMD = .ArrangeMemberProperties(RowDataSource.DataItems, ColumnDataSource.DataItems)
        End With

        ' Order matters here: the dimension source arranges its member properties first. The
        ' property data source and the measure source then prepare and arrange themselves from
        ' that same ParserMemberProperties collection.
        mvarMemberPropertyDataSource.PrepareParserObjects(mvarMemberPropertyDimensionSource.ParserMemberProperties)
        mvarMemberPropertyDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

        mvarMeasureDataSource.ArrangeMemberProperties(mvarMemberPropertyDimensionSource.ParserMemberProperties)

        'Postavljanje broja u tab page
        mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & pomMD & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS

        objectsColumnOriginal = ColumnDataSource.GetParserObjects()
        objectsRowOriginal = RowDataSource.GetParserObjects()
        objectsFilterOriginal = FilterDataSource.GetParserObjects()
        objectsMeasureOriginal = MeasureDataSource.GetParserObjects()

        ' The "for save" collections are passed only to the designer's Add*Members calls.
        objectsColumn = ColumnDataSource.GetParserObjects_forSave()
        objectsRow = RowDataSource.GetParserObjects_forSave()
        objectsFilter = FilterDataSource.GetParserObjects_forSave()
        objectsMeasure = MeasureDataSource.GetParserObjects_forSave()

        objectsColumnWith = ColumnDataSource.GetParserObjects_With()
        objectsRowWith = RowDataSource.GetParserObjects_With()
        objectsFilterWith = FilterDataSource.GetParserObjects_With()
        objectsMeasureWith = MeasureDataSource.GetParserObjects_With()

        ' The function collections from the selectors go to the designer, to ExtractWithExpression
        ' and to each axis parser.
        objectsFunctionRowOriginal = QueryRowFunctionSelector.ParserFunctions
        objectsFunctionColumnOriginal = QueryColumnFunctionSelector.ParserFunctions

        ' 
        ' testira se name vraca svaki pozvani selectedItem zato 
        ' zato se zahva na prvu stivku gdi se prvo java selected Item kad
        ' uzima parentove odnosno još nisu ispunjene collecije objekata za upitnik tj.
        ' kad goa insertuje. 
        ' 
        If objectsColumnOriginal Is Nothing AndAlso _
            objectsRowOriginal Is Nothing AndAlso _
            objectsMeasureOriginal Is Nothing Then

            ' When columns, rows and measures are all Nothing, both commands are cleared here.
            ' Execution still continues. No SELECT is built because the column collection stays
            ' Nothing, so mdx is "" when it is assigned further down.
            QueryEditorSource.MdxCommand = ""
            QueryDesigner.MdxCommand = ""
        End If

        'Pocetak setovanja parametra i prosljedivanje tih parametara parseru

        'Postavljanje pevog kvadrata u set
        Dim rowHUN As String
        ' Both hierarchy-name strings stay empty when there is no designer, and each axis parser
        ' then receives empty strings.
        Dim colHUN As String

        rowHUN = ""
        colHUN = ""

        ' uzima i sastavlja hierarchies name na columns i rows u whereclause
        ' ovise jel IsAutoExecution True ili False radi executte
        If Not mvarQueryDesigner Is Nothing Then
            ' The designer receives the "for save" members and the functions before
            ' RowHierarchiesString and ColHierarchiesString are read.
            mvarQueryDesigner.AddRowMembers(objectsRow)
            mvarQueryDesigner.AddColumnMembers(objectsColumn)
            mvarQueryDesigner.AddFilterMembers(objectsFilter)
            mvarQueryDesigner.AddDataMembers(objectsMeasure)

            mvarQueryDesigner.AddRowFunctions(objectsFunctionRowOriginal)
            mvarQueryDesigner.AddColumnFunctions(objectsFunctionColumnOriginal)

            rowHUN = RowHierarchiesString
            colHUN = ColHierarchiesString


            ' Three layouts leave for OnPrepareNonEmptyNoColumns: rows without measures, measures
            ' alone shown in rows, and rows plus measures shown in rows. A layout with no columns
            ' whose measures are shown in columns does not leave here. Its measures become the
            ' column axis further down.
            If objectsColumnOriginal Is Nothing AndAlso _
               Not objectsRowOriginal Is Nothing AndAlso _
               objectsMeasureOriginal Is Nothing Then

                OnPrepareNonEmptyNoColumns()
                Exit Sub
            ElseIf objectsColumnOriginal Is Nothing AndAlso _
                objectsRowOriginal Is Nothing AndAlso _
                Not objectsMeasureOriginal Is Nothing AndAlso _
                IsMeasureInRow Then

                OnPrepareNonEmptyNoColumns()
                Exit Sub
            ElseIf objectsColumnOriginal Is Nothing AndAlso _
                Not objectsRowOriginal Is Nothing AndAlso _
                Not objectsMeasureOriginal Is Nothing AndAlso _
                IsMeasureInRow Then

                OnPrepareNonEmptyNoColumns()
                Exit Sub
            End If


            'Ispitivanje fajla i pretvaranje metoda filtera u stare setove
            If mvarQueryDesigner.Cube.ServerType <> OlapServerType.Essbase Then
                ' Designer inner queries are registered only for non-Essbase servers. The second
                ' argument is the negation of UseFilter.
                mvarQueryDesigner.AddDesignerInnerQueries(FilterDataSource.DesignerInnerQueries, Not FilterDataSource.UseFilter)
            End If


            'Parsiranje uzimanje imena memebra za kolone i redove
            If RowDataSource.IsDimensionFunctionDefined Then
                ' The row's CPHeirarchies are passed only when a dimension function is defined;
                ' otherwise Nothing is passed. UseGenerateFunction is passed in both cases.
                mvarQueryDesigner.AddRowCPHeirarchies(RowDataSource.CPHeirarchies, RowDataSource.UseGenerateFunction)
            Else
                mvarQueryDesigner.AddRowCPHeirarchies(Nothing, RowDataSource.UseGenerateFunction)
            End If

            'Parsiranje uzimanje imena memebra za kolone i redove
            If ColumnDataSource.IsDimensionFunctionDefined Then
                mvarQueryDesigner.AddColumnCPHeirarchies(ColumnDataSource.CPHeirarchies, ColumnDataSource.UseGenerateFunction)
            Else
                mvarQueryDesigner.AddColumnCPHeirarchies(Nothing, ColumnDataSource.UseGenerateFunction)
            End If
        End If

        ' A failure while extracting function WITH expressions is reported, and query building
        ' stops.
        Try

            ' Each function extracts its WITH expression against QueryDesigner.Cube. If an
            ' exception occurs, the MessageBox is shown and neither MdxCommand is updated, and no
            ' execution happens.
            If Not objectsFunctionRowOriginal Is Nothing AndAlso _
                        objectsFunctionRowOriginal.Count > 0 Then

                Dim pomFunctionRow As ParserFunction

                For Each pomFunctionRow In objectsFunctionRowOriginal
                    pomFunctionRow.ExtractWithExpression(QueryDesigner.Cube)
                Next
            End If

            If Not objectsFunctionColumnOriginal Is Nothing AndAlso _
                        objectsFunctionColumnOriginal.Count > 0 Then

                Dim pomFunctionColumn As ParserFunction

                For Each pomFunctionColumn In objectsFunctionColumnOriginal
                    pomFunctionColumn.ExtractWithExpression(QueryDesigner.Cube)
                Next
            End If

        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        Dim measures As CPStrings

        ' Every measure is appended to the axis that shows measures, and a Nothing collection is
        ' created first. For example, with IsMeasureInColumn off, 3 row objects and 2 measures,
        ' the row collection ends with 5 objects.
        If Not objectsMeasureOriginal Is Nothing AndAlso objectsMeasureOriginal.Count > 0 Then

            For Each pom As ParserObject In objectsMeasureOriginal

                If IsMeasureInColumn Then
                    If objectsColumnOriginal Is Nothing Then
                        objectsColumnOriginal = New ParserObjects(True, True)
                    End If
                    objectsColumnOriginal.Add(pom)
                Else
                    If objectsRowOriginal Is Nothing Then
                        objectsRowOriginal = New ParserObjects(True, True)
                    End If
                    objectsRowOriginal.Add(pom)
                End If
            Next pom
        End If

        ' Uzimam imena member_propertija 

        If Not objectsColumnOriginal Is Nothing Then
            ' All query text is built only when the column collection, including any merged
            ' measures, has items. Otherwise mdx stays "".
            If objectsColumnOriginal.Count > 0 Then

                ' filterMembers is created here and later collects the filter members produced
                ' while building the WHERE clause.
                filterMembers = New ParserFilterMembers

                memberPropertiesRowOriginal = Nothing
                memberPropertiesColumnOriginal = Nothing
                ' Both property variables are reset to Nothing and passed to the data source.
                ' Later they are assigned to a parser only when they are not Nothing.
                mvarMemberPropertyDataSource.GetParserMemberProperties(memberPropertiesRowOriginal, memberPropertiesColumnOriginal)

                ' Uzimam prvi dio  select i with clause
                ' Uzimam Clause za Select
                parser = New ParserDesigner(objectsColumnOriginal, _
                                            rowHUN, colHUN, _
                                            IsAllMembers, _
                                            IsShortNames, _
                                            False)

                ''''''''''''''''''''''''''''''''''''''''''
                ' ISRPVI PUT GDJE TREBA NULL ILI ALL
                ''''''''''''''''''''''''''''''''''''''''''
                parser.IsNullableAxis = IsDiscardEmptyColumn

                parser.EnableDistinctMembers = IsDistinctMembers
                parser.OrganizeDimensions = ColumnDataSource.OrganizeDimensions

                If ColumnDataSource.IsDimensionFunctionDefined Then
                    parser.CPHeirarchies = ColumnDataSource.CPHeirarchies
                End If

                parser.UseGenerateFunction = ColumnDataSource.UseGenerateFunction

                If Not memberPropertiesColumnOriginal Is Nothing Then
                    parser.ParserMemberProperties = memberPropertiesColumnOriginal
                End If

                If Not objectsFunctionColumnOriginal Is Nothing Then
                    parser.ParserFunctions = objectsFunctionColumnOriginal
                End If

                'Dodavanje membera za meru ako je meresInColumn caugh 
                If IsMeasureInColumn Then
                    ' When measures are in columns, member properties flagged IncludeInMeasure
                    ' from both the column and the row property sets are wrapped as ParserObject.
                    ' Only valid objects are appended to the column collection, and this happens
                    ' before PrepareMdxCommand runs.
                    If memberPropertiesColumnOriginal.Count > 0 Then
                        ' Ako je postoje ikakvi MemberProperties morati će biti stnadard
                        For Each pom As ParserMemberProperty In memberPropertiesColumnOriginal
                            ' Provjeraj one property koje se trebaju spojiti sa imenima mjera
                            If pom.IncludeInMeasure Then
                                parserObject = New ParserObject(pom)

                                If parserObject.IsValidObject Then
                                    objectsColumnOriginal.Add(parserObject)

                                End If
                            End If
                        Next
                    End If
                    ' Dodavanje member_propertija u kolone zato jer ako je jedna valuta
                    ' u toj koloni i jedan member property spojen na nju
                    If memberPropertiesRowOriginal.Count > 0 Then
                        ' Ako je postoje ikakvi MemberProperties morati će biti stnadard
                        For Each pom As ParserMemberProperty In memberPropertiesRowOriginal
                            ' Provjeraj one property koje se trebaju spojiti sa imenima mjera
                            If pom.IncludeInMeasure Then
                                parserObject = New ParserObject(pom)
                                If parserObject.IsValidObject Then
                                    objectsColumnOriginal.Add(parserObject)
                                End If
                            End If
                        Next
                    End If

                End If

                ' A successful column pass starts mdx with the column SELECT clause and seeds the
                ' three WITH accumulators. On failure they all stay empty.
                If parser.PrepareMdxCommand(ParserAxisIndex.AxisColumn, "") Then
                    mdx = parser.SelectClause
                    withDimensions = parser.WithClause
                    withMemberClause = parser.WithMemberClause
                    withSetClause = parser.WithSetClause
                End If

                If Not objectsRowOriginal Is Nothing Then
                    If objectsRowOriginal.Count > 0 Then
                        ' The row axis parser is configured the same way as the column one, except
                        ' that IsNullableAxis follows IsDiscardEmptyRows.
                        parser = New ParserDesigner(objectsRowOriginal, _
                                                    rowHUN, colHUN, _
                                                    IsAllMembers, _
                                                    IsShortNames, _
                                                    False)

                        ' Uzimam member_propertije koji se smjetaju u kolone
                        ' Uzimam Clause za Select
                        ''''''''''''''''''''''''''''''''''''''''''
                        ' ISRPVI PUT GDJE TREBA NULL ILI ALL
                        ''''''''''''''''''''''''''''''''''''''''''
                        parser.IsNullableAxis = IsDiscardEmptyRows

                        parser.EnableDistinctMembers = IsDistinctMembers
                        parser.OrganizeDimensions = RowDataSource.OrganizeDimensions

                        If RowDataSource.IsDimensionFunctionDefined Then
                            parser.CPHeirarchies = RowDataSource.CPHeirarchies
                        End If
                        parser.UseGenerateFunction = RowDataSource.UseGenerateFunction

                        If Not memberPropertiesRowOriginal Is Nothing Then
                            parser.ParserMemberProperties = memberPropertiesRowOriginal
                        End If
                        If Not objectsFunctionRowOriginal Is Nothing Then
                            parser.ParserFunctions = objectsFunctionRowOriginal
                        End If

                        'Dodavanje membera za meru ako je meresInColumn caugh 
                        If IsMeasureInRow Then
                            ' This is the row-axis counterpart of the column merge above. Flagged,
                            ' valid member properties from both sets are appended to the row
                            ' collection.
                            If memberPropertiesColumnOriginal.Count > 0 Then
                                For Each pom As ParserMemberProperty In memberPropertiesColumnOriginal
                                    If pom.IncludeInMeasure Then
                                        parserObject = New ParserObject(pom)
                                        If parserObject.IsValidObject Then
                                            objectsRowOriginal.Add(parserObject)
                                        End If
                                    End If
                                Next
                            End If
                            ' Dodavanje member_propertija u ree zato jer ako je jedna valuta
                            ' u tom redu i jedan member property spojen na nju
                            If memberPropertiesRowOriginal.Count > 0 Then
                                ' Ako je postoje ikakvi MemberProperties morati će biti stnadard
                                For Each pom As ParserMemberProperty In memberPropertiesRowOriginal
                                    ' Provjeraj one property koje se trebaju spojiti sa imenima mjera
                                    If pom.IncludeInMeasure Then
                                        parserObject = New ParserObject(pom)
                                        If parserObject.IsValidObject Then
                                            objectsRowOriginal.Add(parserObject)
                                        End If
                                    End If
                                Next
                            End If
                        End If

                        '
                        ' Uzeti imena mjera
                        '
                        measures = MeasureDataSource.GetMeasures()

                        Dim stringListRow As New CPStrings
                        Dim meSubCommand As String

                        ' Besides the returned command, the subtotal call fills stringListRow.
                        ' None of the row axis output reaches the query unless the returned
                        ' command is non-empty.
                        meSubCommand = parser.PrepareSubTotalMdxCommandNECJ1(ParserAxisIndex.AxisRow, _
                                                             measures, stringListRow)

                        If Not String.IsNullOrEmpty(meSubCommand) Then

                            Dim pom() As String
                            Dim ind As Integer

                            ' The command is split on the marker text. meSubTotal is set only when
                            ' exactly two pieces result. With any other count, the row SELECT and
                            ' WITH parts are still merged below.
                            pom = Split(meSubCommand, "CPH19620620CPH")

                            If pom.Length = 2 Then
                                meSubTotal = pom(1)
                            End If

                            ' stringListRow entries are matched to measures by index. Each
                            ' occurrence of measures(ind) in the column text becomes that measure,
                            ' a comma, a line break and stringListRow(ind). For example, a measure
                            ' M with entry S becomes "M," followed by a line break and S.
                            For ind = 0 To stringListRow.Count - 1
                                mdx = Replace(mdx, measures(ind), measures(ind) & "," & vbCrLf & stringListRow(ind))
                            Next ind

                            ' The row SELECT clause is appended directly after the column text,
                            ' with no "|" between them.
                            mdx = mdx & parser.SelectClause

                            ' with clause
                            If withDimensions.Equals(String.Empty) Then
                                withDimensions = parser.WithClause
                            Else
                                withDimensions = withDimensions & "|" & parser.WithClause
                            End If

                            ' with member clause
                            If Not parser.WithMemberClause = "" Then
                                ' Each merged member or set piece ends with "|". For example, an
                                ' existing "A|" merged with a row piece "B" gives "A||B|".
                                If Not withMemberClause = "" Then
                                    withMemberClause = withMemberClause & "|" & parser.WithMemberClause & "|"
                                Else
                                    withMemberClause = parser.WithMemberClause & "|"
                                End If
                            End If

                            ' with Set Clause
                            If Not parser.WithSetClause = "" Then
                                If Not withSetClause = "" Then
                                    withSetClause = withSetClause & "|" & parser.WithSetClause & "|"
                                Else
                                    withSetClause = parser.WithSetClause & "|"
                                End If
                            End If

                        End If

                    End If
                End If

                If Not objectsFilterOriginal Is Nothing AndAlso _
                    objectsFilterOriginal.Count > 0 Then


                    ' With UseFilter on, the filters become a WHERE clause plus filter WITH text.
                    ' With it off, the filter source's InnerClause becomes the FROM subquery.
                    If FilterDataSource.UseFilter Then

                        'Uzimam Wehere klauzulu
                        parser = New ParserDesigner(IsAllMembers, _
                                                    True)

                        parser.measuresHUN = measuresHUn


                        ' WhereClause must run before ParserFilterMembers is read, because the
                        ' filter members are read from that parser afterwards.
                        whereClause = parser.WhereClause(objectsFilterOriginal, True)

                        If Not parser.ParserFilterMembers Is Nothing AndAlso _
                            parser.ParserFilterMembers.Count > 0 Then

                            For Each filterMember In parser.ParserFilterMembers
                                filterMembers.Add(filterMember)
                            Next
                        End If

                        If Not filterMembers Is Nothing AndAlso _
                                filterMembers.Count > 0 Then
                            ' The filter WITH command is built from all collected filter members
                            ' and becomes the start of newQueryInnerCLause.
                            newQueryInnerCLause = parser.GetFilterWithCommand(filterMembers)
                        End If

                        ' uzimanje wiht membera koji se nalaze u filteru
                        ' retci i stupci uzimanje withMember Clause iz retka i stupca je obavljen u drugom dijelu koda
                        ' OVAJ KOD JE SLIČAN S OVIM UZIMANJEM U DODAVANJU PODATKOVNE STAVKE
                        For Each pom As ParserObject In objectsFilterOriginal

                            If Not pom.ServerObject Is Nothing Then

                                Select Case True
                                    Case pom.ServerObject.GetType Is GetType(RangeMember)

                                        If Not CType(pom.ServerObject, RangeMember).WithMemberExpression = String.Empty Then

                                            If Not newQueryInnerCLause = "" Then
                                                newQueryInnerCLause = newQueryInnerCLause & "|" & CType(pom.ServerObject, RangeMember).WithMemberExpression & "|"
                                            Else
                                                newQueryInnerCLause = CType(pom.ServerObject, RangeMember).WithMemberExpression & "|"
                                            End If
                                        End If
                                    Case pom.ServerObject.GetType Is GetType(LocalCalculatedSet)

                                        If Not CType(pom.ServerObject, LocalCalculatedSet).WithFilterExpression = String.Empty Then

                                            If Not newQueryInnerCLause = "" Then
                                                newQueryInnerCLause = newQueryInnerCLause & "|" & CType(pom.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                            Else
                                                newQueryInnerCLause = CType(pom.ServerObject, LocalCalculatedSet).WithFilterExpression & "|"
                                            End If
                                        End If

                                    Case pom.ServerObject.GetType Is GetType(LocalCalculatedMember)

                                        If Not CType(pom.ServerObject, LocalCalculatedMember).WithMemberExpression = String.Empty Then

                                            If Not newQueryInnerCLause = "" Then
                                                newQueryInnerCLause = newQueryInnerCLause & "|" & CType(pom.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                            Else
                                                newQueryInnerCLause = CType(pom.ServerObject, LocalCalculatedMember).WithMemberExpression & "|"
                                            End If
                                        End If
                                End Select
                            End If
                        Next
                    Else
                        fromClause = FilterDataSource.InnerClause
                    End If
                ElseIf Not FilterDataSource.UseFilter Then
                    ' This branch runs only when there are no filter objects and UseFilter is off.
                    ' With filter objects and UseFilter off, the inner clause is taken above.
                    fromClause = FilterDataSource.InnerClause
                End If

                ' with Set Clause
                If Not withSetClause.Equals(String.Empty) Then
                    ' The set definitions are folded into the member clause, so the WITH order
                    ' becomes: axis WITH clause, members, sets, then the subtotal.
                    If Not withMemberClause.Equals(String.Empty) Then
                        withMemberClause = withMemberClause & "|"
                    End If
                    withMemberClause = withMemberClause & withSetClause & "|"
                End If

                If Not withMemberClause.Equals(String.Empty) Then

                    If Not withDimensions.Equals(String.Empty) Then
                        withDimensions = withDimensions & "|"
                    End If

                    withDimensions = withDimensions & withMemberClause & "|"
                End If

                ' The subtotal piece is always preceded by "|". If withDimensions is empty, it
                ' becomes "|" followed by the subtotal and "|".
                If Not meSubTotal.Equals(String.Empty) Then
                    withDimensions = withDimensions & "|"
                    withDimensions = withDimensions & meSubTotal & "|"
                End If

                Dim retVal As String

                retVal = ""

                ' retVal joins the WITH text and the filter inner text with "|". It is left empty
                ' only when both are empty.
                If Not withDimensions.Equals(String.Empty) Then
                    If Not newQueryInnerCLause = "" Then
                        retVal = withDimensions & "|" & newQueryInnerCLause & "|"
                    Else
                        retVal = withDimensions & "|"
                    End If

                ElseIf Not newQueryInnerCLause = "" Then
                    retVal = newQueryInnerCLause & "|"
                End If

                Dim withHidden As String

                withHidden = ""

                ' Hidden WITH members are taken from the column, row, filter and measure "With"
                ' collections, in that order, and appended after the other WITH text.
                withHidden = withHidden & WithFromHidenWithMembers(objectsColumnWith)
                withHidden = withHidden & WithFromHidenWithMembers(objectsRowWith)
                withHidden = withHidden & WithFromHidenWithMembers(objectsFilterWith)
                withHidden = withHidden & WithFromHidenWithMembers(objectsMeasureWith)

                If Not withHidden = "" Then

                    If Not String.IsNullOrEmpty(retVal) Then
                        retVal = retVal & "|" & withHidden
                    Else
                        retVal = withHidden
                    End If
                End If

                If Not retVal = "" Then

                    ' Only non-empty WITH text is optimized and then passed through GetWithMdx
                    ' before it is placed ahead of the SELECT text.
                    retVal = CommonRoutines.OptimizeMdxCommand(retVal)
                    retVal = GetWithMdx(retVal)

                End If

                If Not retVal = "" Then
                    mdx = retVal & "|" & mdx
                End If

                ' An inner clause turns the FROM into a parenthesised subquery, and any WHERE
                ' clause is then left out. Otherwise FROM names SelectedCube using whichever
                ' parser was built last (column, row or filter), and the WHERE clause follows if
                ' there is one.
                If Not fromClause = "" Then
                    fromClause = "FROM |(|" & fromClause & "|)"
                    mdx = mdx & "|" & fromClause
                Else
                    mdx = mdx & "|" & parser.FromClause(SelectedCube.Name)

                    If Not whereClause = "" Then
                        mdx = mdx & "|" & whereClause
                    End If
                End If

                ' The whole assembled command, with its "|" separators, is optimized once more
                ' before it is stored.
                mdx = CommonRoutines.OptimizeMdxCommand(mdx)

            End If
        End If

        ' The editor receives the command without CELL PROPERTIES. Only the designer's copy is
        ' passed through Prepare_CELL_PROPERTIES.
        QueryEditorSource.MdxCommand = mdx

        If Not mvarQueryDesigner Is Nothing Then
            mdx = Prepare_CELL_PROPERTIES(mdx)

            mvarQueryDesigner.MdxCommand = mdx
        End If

        'End setovanja parametara

        'End setovanje brojeva za header mjera
        If IsAutoExecution AndAlso Not CType(CubePlayerResultsTableSource, CubePlayerTableSource).IsQuery2000Busy Then
            ' The query runs only when auto execution is on and the table's IsQuery2000Busy is
            ' false. Otherwise AdjustMenus is raised. Either way, OnRecordChanges runs when
            ' RecordChanges is set, and then PostaviCaptionZaMjere is called.
            CType(CubePlayerResultsTableSource, CubePlayerTableSource).ExecuteQuery(mvarQueryDesigner)
        Else

            'Obarenje knop za execute kad šalim objekte u cvorove
            OnGeneralPropertyChanged(FormQueryDesignerSource.GeneralPropertyEnum.AdjustMenus, "", Nothing, Nothing)

            'Refreshuje se button Execute
        End If
        'End execuve query

        'Aktivni record changes za mi knopi
        'Ne treb se zahvatiti transakcija kad postavljam kao record changes
        If RecordChanges Then OnRecordChanges()

        'male promjene MeasurePodatkovna cell nosi ime noda a ne headera mjere
        PostaviCaptionZaMjere()
    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
