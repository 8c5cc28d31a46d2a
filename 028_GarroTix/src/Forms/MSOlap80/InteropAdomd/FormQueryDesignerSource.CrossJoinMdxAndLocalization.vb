' Builds the MDX query text for the query designer form from its column, row, measure and filter
' selections, and refreshes the form's localized texts. GetNonEmptyCrossJoinMDX merges the
' measures into one axis and lets a ParserDesigner per axis produce select and WITH fragments. It
' then adds definitions taken from the filters plus a slicer, joins everything with "|" separators
' and passes the result through OptimizeMdxCommand. The measuresHUn property lazily resolves and
' caches the measures hierarchy name through FindMeasureHierarchyUniqueName for the filter
' designer. ResetLocalization sets the resource culture before pushing the language to child
' sources and retitling the browser tabs, and GetWithMdx rebuilds a WITH block from member
' definitions found in MDX text.
Imports System
Imports System.XML
Imports System.Drawing
Imports System.Globalization
Imports System.Windows.Forms
Imports System.Windows.Forms.Screen
Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Startup
Imports GarroTix.Orion
Imports GarroTix.OrionCore
Imports GarroTix.Strings
Imports GarroTix.Orion.Cryptography
Imports GarroTix.Common
Imports GarroTix.WinForms
Imports GarroTix.Controls
Imports GarroTix.Licencing
Imports GarroTix.Ribbon.RibbonStaticVariables

Imports GarroTix.Forms
Imports GarroTix.Forms.Common
Imports GarroTix.Forms.Print

Imports GarroTix.EditorControls.MdxEditorControl.MdxEditorControl

Imports GarroTix.Connectors.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.MSOlapConstants
Imports GarroTix.Connectors.MSOlap80.InteropAdomdAdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.Controls.ControlBase
Imports GarroTix.Controls.MSOlap80.Solution
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Forms.InteropAdomd

Imports GarroTix.XLSToXML
Imports GarroTix.Common.Tooltips
Imports GarroTix.Ribbon.ConnectionRibbon

Namespace Forms.MSOlap80.InteropAdomd


Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource


#Region " Remote_methods_ "

    ''' <summary>
    ''' Walks the cube's dimensions and takes the first one whose DimensionType is
    ''' MeasuresDimension, caching its UniqueName in mvarMeasuresHUn and returning it. A Nothing
    ''' cube caches and returns "[Measures]". When no dimension matches, "" is returned and the
    ''' cache is left as it was, so the measuresHUn getter searches again on its next call.
    ''' </summary>
    Private Function FindMeasureHierarchyUniqueName(ByVal c As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube) As String

        If c Is Nothing Then
            mvarMeasuresHUn = "[Measures]"
            Return "[Measures]"
        End If

        For Each d As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In c.Dimensions
            If d.DimensionType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.DimensionTypeEnum.MeasuresDimension Then
                mvarMeasuresHUn = d.UniqueName
                Return d.UniqueName
            End If
        Next

        Return ""

    End Function

    ''' <summary>
    ''' Getter resolves the name lazily: an empty cache triggers a search of SelectedCube, an empty
    ''' result or any exception falls back to "[Measures]", and otherwise the cached name is
    ''' returned. Setting an empty string makes the next read search the cube again.
    ''' </summary>
    Private Property measuresHUn() As String
        Get

            Try

                If (String.IsNullOrEmpty(mvarMeasuresHUn)) Then
                    FindMeasureHierarchyUniqueName(SelectedCube)
                End If

                If (String.IsNullOrEmpty(mvarMeasuresHUn) = True) Then
                    Return "[Measures]"
                End If

            Catch ex As System.Exception

                Return "[Measures]"

            End Try

            Return mvarMeasuresHUn

        End Get

        Set(ByVal value As String)
            mvarMeasuresHUn = value
        End Set

    End Property

    ''' <summary>
    ''' Returns the finished MDX text, or "" when the column axis is empty even after measures are
    ''' merged into it, so a query with only rows produces nothing. The axis that holds the measures
    ''' is prepared with PrepareMdxCommand and the other axis with
    ''' PrepareNonEmptyCrossJoinMdxCommand. The WITH, member, set and filter fragments are gathered
    ''' separately and then folded together in a fixed order.
    ''' </summary>
    Protected Friend Overridable Function GetNonEmptyCrossJoinMDX() As String

        Dim mdxQuery As String = ""

        Dim withClause As String = ""
        Dim withMemberClause As String = ""
        Dim withSetClause As String = ""

        Dim filterWithClause As String = ""
        Dim filterMdx As String = ""

        Dim columnParserObjects As ParserObjects
        Dim rowParserObjects As ParserObjects
        Dim filterParserObjects As ParserObjects
        Dim measureParserObjects As ParserObjects

        Dim rowParserFunctions As ParserFunctions
        Dim columnParserFunctions As ParserFunctions

        Dim rowGroupDimension As String = ""
        Dim colGroupDimension As String = ""

        columnParserObjects = Me.ColumnDataSource.GetParserObjects
        rowParserObjects = Me.RowDataSource.GetParserObjects
        filterParserObjects = Me.FilterDataSource.GetParserObjects
        measureParserObjects = Me.MeasureDataSource.GetParserObjects

        rowParserFunctions = QueryRowFunctionSelector.ParserFunctions
        columnParserFunctions = QueryColumnFunctionSelector.ParserFunctions

        ' Each measure is appended to the column list or the row list according to
        ' IsMeasureInColumn. A list that came back as Nothing is created with New
        ' ParserObjects(True, True) so the measures still land on an axis.
        If (Not measureParserObjects Is Nothing) Then

            If (measureParserObjects.Count > 0) Then

                For Each pofr In measureParserObjects

                    If (Me.IsMeasureInColumn = True) Then
                        If (columnParserObjects Is Nothing) Then
                            columnParserObjects = New ParserObjects(True, True)
                        End If
                        columnParserObjects.Add(pofr)
                    Else
                        If (rowParserObjects Is Nothing) Then
                            rowParserObjects = New ParserObjects(True, True)
                        End If
                        rowParserObjects.Add(pofr)
                    End If

                Next

            End If

        End If

        ' Both group-dimension strings go to every axis designer, whichever axis it builds.
        rowGroupDimension = Me.RowHierarchiesString
        colGroupDimension = Me.ColHierarchiesString

        Dim queryDesigner As ParserDesigner

        'Kolone
        If (Not columnParserObjects Is Nothing) Then

            ' The whole assembly, including rows, filters and the FROM clause, runs only inside
            ' this block.
            If (columnParserObjects.Count > 0) Then

                Dim cPOFR As ParserObject

                Dim filterParserMembers As ParserFilterMembers = New ParserFilterMembers

                Dim pomp As ParserMemberProperties = Nothing
                Dim cppMemberProperties As ParserMemberProperties = Nothing

                ' Fills both lists by reference: pomp is later given to the row designer and
                ' cppMemberProperties to the column designer.
                mvarMemberPropertyDataSource.GetParserMemberProperties(pomp, cppMemberProperties)

                queryDesigner = New ParserDesigner(columnParserObjects, rowGroupDimension, colGroupDimension, Me.IsAllMembers, Me.IsShortNames, False)
                queryDesigner.IsNullableAxis = Me.IsDiscardEmptyColumn
                queryDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                If (Not cppMemberProperties Is Nothing) Then
                    queryDesigner.ParserMemberProperties = cppMemberProperties
                End If

                If (Not columnParserFunctions Is Nothing) Then
                    queryDesigner.ParserFunctions = columnParserFunctions
                End If

                ' With measures on columns, member properties from both lists that have
                ' IncludeInMeasure set become ParserObjects and are appended to the column list
                ' before preparation, so they sit beside the measures. Only objects whose
                ' IsValidObject is True are added.
                If (Me.IsMeasureInColumn = True) Then

                    'Add measured member properties 
                    If (cppMemberProperties.Count > 0) Then
                        For Each memberProperty As ParserMemberProperty In cppMemberProperties
                            If (memberProperty.IncludeInMeasure = True) Then
                                Dim poMemberProperty As New ParserObject(memberProperty)
                                If (poMemberProperty.IsValidObject = True) Then
                                    columnParserObjects.Add(poMemberProperty)
                                End If
                            End If
                        Next
                    End If

                    If (pomp.Count > 0) Then
                        For Each memberProperty As ParserMemberProperty In pomp
                            If (memberProperty.IncludeInMeasure = True) Then
                                Dim poMemberProperty As New ParserObject(memberProperty)
                                If (poMemberProperty.IsValidObject = True) Then
                                    columnParserObjects.Add(poMemberProperty)
                                End If

                            End If
                        Next
                    End If

                    ' Column results initialise the accumulators. If preparation fails, the select
                    ' text and all WITH parts stay "" and later axes start from empty.
                    If (queryDesigner.PrepareMdxCommand(ParserAxisIndex.Columns, "")) Then
                        mdxQuery = queryDesigner.SelectClause

                        withClause = queryDesigner.WithClause
                        withMemberClause = queryDesigner.WithMemberClause
                        withSetClause = queryDesigner.WithSetClause
                    End If
                Else
                    ' Columns without measures are prepared as a non-empty cross join instead.
                    If (queryDesigner.PrepareNonEmptyCrossJoinMdxCommand(ParserAxisIndex.Columns)) Then
                        mdxQuery = queryDesigner.SelectClause

                        withClause = queryDesigner.WithClause
                        withMemberClause = queryDesigner.WithMemberClause
                        withSetClause = queryDesigner.WithSetClause
                    End If

                End If

                ' The row designer replaces the column designer in queryDesigner, and its select
                ' clause is appended directly after the column text with no separator.
                If (Not rowParserObjects Is Nothing) Then

                    If (rowParserObjects.Count > 0) Then

                        queryDesigner = New ParserDesigner(rowParserObjects, rowGroupDimension, colGroupDimension, Me.IsAllMembers, Me.IsShortNames, False)
                        queryDesigner.IsNullableAxis = Me.IsDiscardEmptyRows
                        queryDesigner.EnableDistinctMembers = Me.IsDistinctMembers

                        If (Not pomp Is Nothing) Then
                            queryDesigner.ParserMemberProperties = pomp
                        End If
                        If (Not rowParserFunctions Is Nothing) Then
                            queryDesigner.ParserFunctions = rowParserFunctions
                        End If

                        If (Me.IsMeasureInColumn = True) Then

                            If (queryDesigner.PrepareNonEmptyCrossJoinMdxCommand(ParserAxisIndex.Rows)) Then
                                mdxQuery = mdxQuery + queryDesigner.SelectClause

                                ' The plain WITH clause is taken from rows only when the column
                                ' axis produced none, so the first non-empty one wins and the
                                ' other is dropped.
                                If (withClause.Equals(String.Empty)) Then
                                    withClause = queryDesigner.WithClause
                                End If

                                ' Member and set fragments are accumulated instead. For example, a
                                ' column member clause "A" and a row member clause "B" give
                                ' "A|B|", while "B" alone gives "B|".
                                If (Not (queryDesigner.WithMemberClause = "")) Then
                                    If (Not withMemberClause = "") Then
                                        withMemberClause = withMemberClause + "|" + queryDesigner.WithMemberClause + "|"
                                    Else
                                        withMemberClause = queryDesigner.WithMemberClause + "|"
                                    End If
                                End If

                                If (Not (queryDesigner.WithSetClause = "")) Then
                                    If (Not withSetClause = "") Then
                                        withSetClause = withSetClause + "|" + queryDesigner.WithSetClause + "|"
                                    Else
                                        withSetClause = queryDesigner.WithSetClause + "|"
                                    End If
                                End If

                            End If

                        Else

                            ' Mirrors the column case: with measures on rows, valid member
                            ' properties flagged IncludeInMeasure from both lists are appended to
                            ' the row list before PrepareMdxCommand.
                            If (cppMemberProperties.Count > 0) Then
                                For Each memberProperty As ParserMemberProperty In cppMemberProperties
                                    If (memberProperty.IncludeInMeasure = True) Then
                                        Dim poMemberProperty As New ParserObject(memberProperty)
                                        If (poMemberProperty.IsValidObject = True) Then
                                            rowParserObjects.Add(poMemberProperty)
                                        End If
                                    End If
                                Next
                            End If

                            If (pomp.Count > 0) Then
                                For Each memberProperty As ParserMemberProperty In pomp
                                    If (memberProperty.IncludeInMeasure = True) Then
                                        Dim poMemberProperty As New ParserObject(memberProperty)
                                        If (poMemberProperty.IsValidObject = True) Then
                                            rowParserObjects.Add(poMemberProperty)
                                        End If
                                    End If
                                Next
                            End If

                            If (queryDesigner.PrepareMdxCommand(ParserAxisIndex.Rows, "")) Then
                                mdxQuery = mdxQuery + queryDesigner.SelectClause

                                If (withClause.Equals(String.Empty)) Then
                                    withClause = queryDesigner.WithClause
                                End If

                                If (Not (queryDesigner.WithMemberClause = "")) Then
                                    If (Not withMemberClause = "") Then
                                        withMemberClause = withMemberClause + "|" + queryDesigner.WithMemberClause + "|"
                                    Else
                                        withMemberClause = queryDesigner.WithMemberClause + "|"
                                    End If
                                End If

                                If (Not (queryDesigner.WithSetClause = "")) Then
                                    If (Not withSetClause = "") Then
                                        withSetClause = withSetClause + "|" + queryDesigner.WithSetClause + "|"
                                    Else
                                        withSetClause = queryDesigner.WithSetClause + "|"
                                    End If
                                End If

                            End If

                        End If

                    End If

                End If

                ' Filters use a separate designer built with a different constructor. Reading
                ' measuresHUn here is what triggers the lazy measures-hierarchy lookup.
                If (Not filterParserObjects Is Nothing) Then

                    If (filterParserObjects.Count > 0) Then

                        queryDesigner = New ParserDesigner(IsAllMembers, True)
                        queryDesigner.measuresHUN = measuresHUn

                        ' WhereClause returns the slicer text, which is kept for the end of the
                        ' query. It also fills the designer's ParserFilterMembers, which are
                        ' copied locally and turned into WITH definitions by GetFilterWithCommand.
                        filterWithClause = queryDesigner.WhereClause(filterParserObjects, True)

                        If Not queryDesigner.ParserFilterMembers Is Nothing Then

                            If queryDesigner.ParserFilterMembers.Count > 0 Then
                                For Each filterMember As ParserFilterMember In queryDesigner.ParserFilterMembers
                                    filterParserMembers.Add(filterMember)
                                Next
                            End If

                        End If

                        If Not filterParserMembers Is Nothing Then
                            If filterParserMembers.Count > 0 Then
                                filterMdx = queryDesigner.GetFilterWithCommand(filterParserMembers)
                            End If
                        End If

                        ' Each filter object's server object is then matched by exact type,
                        ' because GetType Is does not match subclasses. RangeMember and
                        ' LocalCalculatedMember contribute their WithMemberExpression and
                        ' LocalCalculatedSet its WithFilterExpression. Each non-empty expression
                        ' is appended to filterMdx with "|" separators.
                        For Each cPOFR In filterParserObjects

                            If Not cPOFR.ServerObject Is Nothing Then

                                Select Case True

                                    Case cPOFR.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember)

                                        If (CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression <> String.Empty) Then

                                            If (Not filterMdx = "") Then
                                                filterMdx = filterMdx + "|" + CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression + "|"
                                            Else
                                                filterMdx = CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.RangeMember).WithMemberExpression + "|"
                                            End If

                                        End If

                                    Case cPOFR.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet)

                                        If (CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression <> String.Empty) Then

                                            If (Not filterMdx = "") Then
                                                filterMdx = filterMdx + "|" + CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression + "|"
                                            Else
                                                filterMdx = CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedSet).WithFilterExpression + "|"
                                            End If

                                        End If

                                    Case cPOFR.ServerObject.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember)

                                        If (CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression <> String.Empty) Then

                                            If (Not filterMdx = "") Then
                                                filterMdx = filterMdx + "|" + CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression + "|"
                                            Else
                                                filterMdx = CType(cPOFR.ServerObject, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.LocalCalculatedMember).WithMemberExpression + "|"
                                            End If

                                        End If

                                End Select

                            End If

                        Next

                    End If

                End If

                ' Sets are folded into the member clause and the members into the WITH clause. For
                ' example, members "A|B|" and sets "S|" give "A|B||S||", and with a WITH clause
                ' "W" the final text is "W|A|B||S|||".
                If Not withSetClause.Equals(String.Empty) Then
                    If Not withMemberClause.Equals(String.Empty) Then
                        withMemberClause = withMemberClause + "|"
                    End If
                    withMemberClause = withMemberClause + withSetClause + "|"
                End If

                If Not withMemberClause.Equals(String.Empty) Then
                    If Not withClause.Equals(String.Empty) Then
                        withClause = withClause + "|"
                    End If
                    withClause = withClause + withMemberClause + "|"
                End If

                ' The final prefix order is WITH, then the combined WITH clause, then the filter
                ' definitions, then the select clauses. Filter definitions alone still get a
                ' "WITH|" prefix, and with neither part the select text stays as it is.
                If Not withClause.Equals(String.Empty) Then
                    If Not filterMdx = "" Then
                        mdxQuery = "WITH|" + withClause + "|" + filterMdx + "|" + mdxQuery
                    Else
                        mdxQuery = "WITH|" + withClause + "|" + mdxQuery
                    End If
                Else
                    If Not filterMdx = "" Then
                        mdxQuery = "WITH|" + filterMdx + "|" + mdxQuery
                    End If
                End If

                ' FROM is built by whichever designer was created last (filter, row or column)
                ' from SelectedCube.Name, so a cube must be selected by this point.
                mdxQuery = mdxQuery + "|" + queryDesigner.FromClause(Me.SelectedCube.Name)

                ' The slicer text from WhereClause always comes last, after FROM.
                If (Not filterWithClause = "") Then
                    mdxQuery = mdxQuery + "|" + filterWithClause
                End If

                ' The whole "|"-separated text is passed to OptimizeMdxCommand, and its result is
                ' what the method returns.
                mdxQuery = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.OptimizeMdxCommand(mdxQuery)

            End If

        End If

        Return mdxQuery

    End Function

    ''' <summary>
    ''' Order matters here: the base reset runs first, then the resource culture is set, and only
    ''' then are child sources and tab titles refreshed so they read strings in that culture. The
    ''' four dimension sources receive SelectedLanguage before their own reset, while the data
    ''' sources and function selectors are only reset.
    ''' </summary>
    Public Overrides Sub ResetLocalization()

        MyBase.ResetLocalization()

        ' A culture is assigned only when none is set, so an existing mvarCulture is kept across
        ' calls.
        If mvarCulture Is Nothing Then
            mvarCulture = CultureInfo.CurrentCulture
            mvarCulture = CultureInfo.CreateSpecificCulture("")
        End If
        ' This culture governs every My.Resources.CubePlayerLocalization lookup below.
        My.Resources.CubePlayerLocalization.Culture = mvarCulture

        If Not mvarStandardDimensionSource Is Nothing Then
            mvarStandardDimensionSource.SelectedLanguage = Me.SelectedLanguage
            mvarStandardDimensionSource.ResetLocalization()
        End If

        If Not mvarTimeDimensionSource Is Nothing Then
            mvarTimeDimensionSource.SelectedLanguage = Me.SelectedLanguage
            mvarTimeDimensionSource.ResetLocalization()
        End If

        If Not mvarMeasureDimensionSource Is Nothing Then
            mvarMeasureDimensionSource.SelectedLanguage = Me.SelectedLanguage
            mvarMeasureDimensionSource.ResetLocalization()
        End If

        If Not mvarNamedSetDimensionSource Is Nothing Then
            mvarNamedSetDimensionSource.SelectedLanguage = Me.SelectedLanguage
            mvarNamedSetDimensionSource.ResetLocalization()
        End If

        If Not mvarRowDataSource Is Nothing Then
            mvarRowDataSource.ResetLocalization()
        End If

        If Not mvarColumnDataSource Is Nothing Then
            mvarColumnDataSource.ResetLocalization()
        End If

        If Not mvarMeasureDataSource Is Nothing Then
            mvarMeasureDataSource.ResetLocalization()
        End If

        If Not mvarFilterDataSource Is Nothing Then
            mvarFilterDataSource.ResetLocalization()
        End If

        If Not mvarMemberPropertyDataSource Is Nothing Then
            mvarMemberPropertyDataSource.ResetLocalization()
        End If

        If Not mvarQueryRowFunctionSelector Is Nothing Then
            mvarQueryRowFunctionSelector.ResetLocalization()
        End If

        If Not mvarQueryColumnFunctionSelector Is Nothing Then
            mvarQueryColumnFunctionSelector.ResetLocalization()
        End If

        ' The tab retitling sits in a Try with an empty Catch, so a failure leaves the remaining
        ' titles as they were and execution still reaches PostaviCaptionZaMjere.
        Try

            If Not mvarTabDimensionBrowser Is Nothing Then
                ' The member-properties title embeds the item count. For example, three data items
                ' give TAB_PAGE_MEMBER_PROPERTIES & " (3) " & ELEMENT_ITEMS, and missing DataItems
                ' give " (0) ".
                Dim numberOfMembers As Integer = 0
                If Not mvarMemberPropertyDimensionSource.DataItems Is Nothing Then
                    numberOfMembers = mvarMemberPropertyDimensionSource.DataItems.Count
                End If

                mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES & " (" & CType(numberOfMembers, String) & ") " & My.Resources.CubePlayerLocalization.ELEMENT_ITEMS
                mvarPageNamedSets.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_NAMED_SET
                mvarPageMeasures.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
                mvarPageTimeDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
                mvarPageStandardDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION

                mvarPageMemberProperties.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES
                mvarPageNamedSets.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_NAMED_SET
                mvarPageMeasures.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
                mvarPageTimeDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
                mvarPageStandardDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION

                ' Cubes on a ServerType2005 server replace the named-set title and tooltip
                ' assigned just above with the Z0000_TAB_PAGE_NAMED_SET_2005 text.
                If Not mvarQueryDesigner Is Nothing AndAlso
                    Not mvarQueryDesigner.Cube Is Nothing AndAlso
                    mvarQueryDesigner.Cube.ServerType = OlapServerType.ServerType2005 Then
                    mvarPageNamedSets.Title = My.Resources.CubePlayerLocalization.Z0000_TAB_PAGE_NAMED_SET_2005
                    mvarPageNamedSets.ToolTip = My.Resources.CubePlayerLocalization.Z0000_TAB_PAGE_NAMED_SET_2005
                End If

                If Not mvarQueryDesigner.Cube Is Nothing Then
                    ' The cube's dimension tooltips are appended after the resource text. Because
                    ' both ToolTips are reassigned from resources first, repeated calls do not
                    ' pile up text.
                    mvarPageTimeDimensions.ToolTip += mvarQueryDesigner.Cube.GetTimeDimensionsToolTip
                    mvarPageStandardDimensions.ToolTip += mvarQueryDesigner.Cube.GetStandardDimensionsToolTip
                End If

            End If

        Catch ex As System.Exception

        End Try

        PostaviCaptionZaMjere()

    End Sub

    ''' <summary>
    ''' Accepts PropertyChangedImportLocal from all four dimension sources and does nothing with it.
    ''' The method is Overridable, so a derived form can react to these events.
    ''' </summary>
    Protected Overridable Sub OnPropertyImportLocal(ByVal MySender As QueryDesignerDimensionSource, ByVal MyProperty As QueryDesignerDimensionSource.PropertyImportLocal, ByRef MyData1 As Object, ByRef MyData2 As Object) Handles mvarStandardDimensionSource.PropertyChangedImportLocal, _
                                                                                                                                                                                                  mvarTimeDimensionSource.PropertyChangedImportLocal, _
                                                                                                                                                                                                  mvarMeasureDimensionSource.PropertyChangedImportLocal, _
                                                                                                                                                                                                  mvarNamedSetDimensionSource.PropertyChangedImportLocal

    End Sub

    ''' <summary>
    ''' Extracts the WITH member definitions from the given MDX through ExtractWithMembers with the
    ''' current cube and rebuilds them as "WITH|" followed by each expression. For example, members
    ''' E1 and E2 give "WITH| E1| E2||". Empty input or no members found returns "".
    ''' </summary>
    Protected Function GetWithMdx(ByVal MyWithMdx As String) As String

        Dim CPS As New CPStrings

        Dim WithMdx As String = ""

        Try

            If MyWithMdx = "" Then
                Exit Try
            End If

            Dim QueryWithMembers As New QueryWithMembers
            Dim WithMdxSearch As String = ""

            WithMdxSearch = MyWithMdx

            WithMdxSearch = Replace(WithMdxSearch, vbCrLf, " ")
            WithMdxSearch = Replace(WithMdxSearch, vbLf, " ")
            WithMdxSearch = Replace(WithMdxSearch, vbTab, " ")
            WithMdxSearch = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.RemoveExtraBlanks(WithMdxSearch)

            ' Extraction is given the caller's original text, MyWithMdx, and needs
            ' mvarQueryDesigner with its Cube.
            GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CommonRoutines.ExtractWithMembers(mvarQueryDesigner.Cube, QueryWithMembers, MyWithMdx)

            If QueryWithMembers Is Nothing Then
                Exit Try
            End If

            If QueryWithMembers.Count <= 0 Then
                Exit Try
            End If

            WithMdx = ""
            For Each QueryWithMember As QueryWithMember In QueryWithMembers
                WithMdx = WithMdx + " " + QueryWithMember.Expression + "|"
            Next

            If WithMdx <> "" Then
                WithMdx = "WITH|" + WithMdx + "|"
            End If

        Catch ex As System.Exception
            ' On any exception, the caller's MDX is returned unchanged instead of a rebuilt block.
            WithMdx = MyWithMdx
        End Try

        'Kraj
        Return WithMdx

    End Function

#End Region

End Class

End Namespace
