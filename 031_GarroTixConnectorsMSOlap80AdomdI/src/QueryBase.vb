' Holds the state of one MDX query against an OLAP cube: the server, data source, database and
' cube names, the query text in default, current and parameterised forms, timing figures, and many
' references to elements of the query's XML settings document. One constructor takes its item file
' and document from a dashboard group. The others take a solution and can derive the item file
' from a name, a location and an object type, then load settings through InitialiseDocument or
' Init depending on VersionSwitch.IsStableVersion. Parameters are applied in two steps:
' InitialiseCurrentMdx_SecureParameters puts each parameter's replacement token into the default
' MDX and stores the result in MDXparamsDefault_temp. InitialiseCurrentMdx then swaps each token
' for the parameter's current value and writes the text to MdxCommand, to the parameterised
' command and to every parameter, so the first step has to run before the second.
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Configuration
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Version

Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InteropAdomdParser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InteropAdomdConstants

Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle

#Region "Constants"

    ''' <summary>
    ''' These are the XML entity forms of the five characters XML reserves: less-than, greater-than,
    ''' ampersand, apostrophe and double quote.
    ''' </summary>
    Protected Const XML_LEFT_BRACKET As String = "&lt;"
    Protected Const XML_RIGHT_BRACKET As String = "&gt;"
    Protected Const XML_AMPERSAND As String = "&amp;"
    Protected Const XML_SINGLE_QUOTE As String = "&apos;"
    Protected Const XML_DOUBLE_QUOTE As String = "&quot;"

#End Region

    ''' <summary>
    ''' Stays Nothing when the query is built from a dashboard group; the solution constructors
    ''' store the solution passed in.
    ''' </summary>
    Protected mvarSolution As Solution
    Protected mvarCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
    Protected mvarDefaultMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
    Protected mvarQueryParameters As QueryParameters
    Protected mvarHistories As QueryHistories
    ''' <summary>
    ''' mvarMdxCommand
    ''' </summary>
    Private mvarMdxCommand As String
    ''' <summary>
    ''' Source text for parameter marking. InitialiseCurrentMdx_SecureParameters and the private
    ''' substitution variants read it through DefaultMdxCommand and leave it unchanged.
    ''' </summary>
    Protected mvarDefaultMdxCommand As String = ""
    ''' <summary>
    ''' mvarParemeterisedMdxCommand
    ''' </summary>
    Private mvarParemeterisedMdxCommand As String
    ''' <summary>
    ''' mvarServerName
    ''' </summary>
    Protected mvarServerName As String
    ''' <summary>
    ''' Empty unless the solution constructor finds a non-empty DataSourceInfo on the solution.
    ''' </summary>
    Protected mvarDataSourceInfo As String = ""
    ''' <summary>
    ''' mvarDatabaseName
    ''' </summary>
    Protected mvarDatabaseName As String
    ''' <summary>
    ''' mvarCubeName
    ''' </summary>
    Protected mvarCubeName As String

    ''' <summary>
    ''' Taken from the dashboard in the dashboard constructor; otherwise Init fills it, and it stays
    ''' Nothing when the item file does not exist.
    ''' </summary>
    Protected mvarQueryDocument As CubePlayerXmlDocument
    Protected mvarSolutionQueryElement As System.Xml.XmlElement
    ''' <summary>
    ''' References to elements of the query document for stored settings, one field per setting. Of
    ''' these, this file assigns only mvarItemRoot, in Init.
    ''' </summary>
    Protected mvarItemRoot As System.Xml.XmlElement
    Protected mvarItemServer As System.Xml.XmlElement
    Protected mvarItemDataSourceInfo As System.Xml.XmlElement
    Protected mvarItemDatabase As System.Xml.XmlElement
    Protected mvarItemCube As System.Xml.XmlElement
    Protected mvarItemDiscardEmptyRows As System.Xml.XmlElement
    Protected mvarItemDiscardEmptyColumns As System.Xml.XmlElement
    Protected mvarItemAllowOnlyDistinctMembers As System.Xml.XmlElement
    Protected mvarItemMeasureInColumn As System.Xml.XmlElement
    Protected mvarItemAutoExecution As System.Xml.XmlElement
    Protected mvarItemShow2DGraph As System.Xml.XmlElement
    Protected mvarItemShowCurrentmemberGraph As System.Xml.XmlElement
    Protected mvarItemComments As System.Xml.XmlElement
    Protected mvarItemNonEmptyCrossJoin As System.Xml.XmlElement
    Protected mvarItemShortNames As System.Xml.XmlElement
    Protected mvarItemAllMembers As System.Xml.XmlElement
    Protected mvarItemMeasurePosition As System.Xml.XmlElement
    Protected mvarItemAkBool As System.Xml.XmlElement
    Protected mvarIsPivotTable As System.Xml.XmlElement
    Protected mvarIsMixedTable As System.Xml.XmlElement
    Protected mvarDoWeHaveSum As System.Xml.XmlElement
    Protected mvarDoWeHaveAverage As System.Xml.XmlElement
    Protected mvarItemAkString As System.Xml.XmlElement
    Protected mvarTableOperationsListPacked As System.Xml.XmlElement
    Protected mvarTableOperationsBaseMDX As System.Xml.XmlElement
    Protected mvarItemIsMGDefault As System.Xml.XmlElement
    Protected mvarItemUseCellProperties As System.Xml.XmlElement

    ''' <summary>
    ''' Element references for the cell properties that can be stored with the query, one per
    ''' property name.
    ''' </summary>
    Protected mvarCELL_FORMATTED_VALUE As System.Xml.XmlElement
    Protected mvarCELL_VALUE As System.Xml.XmlElement
    Protected mvarCELL_CELL_ORDINAL As System.Xml.XmlElement
    Protected mvarCELL_NON_EMPTY_BEHAVIOR As System.Xml.XmlElement
    Protected mvarCELL_FORMAT_STRING As System.Xml.XmlElement
    Protected mvarCELL_SOLVE_ORDER As System.Xml.XmlElement
    Protected mvarCELL_CELL_EVALUATION_LIST As System.Xml.XmlElement
    Protected mvarCELL_BACK_COLOR As System.Xml.XmlElement
    Protected mvarCELL_FORE_COLOR As System.Xml.XmlElement
    Protected mvarCELL_FONT_FLAG As System.Xml.XmlElement
    Protected mvarCELL_FONT_SIZE As System.Xml.XmlElement


    Protected mvarItemMdxCommand As System.Xml.XmlElement
    ''' <summary>
    ''' CDATA section holding the stored query text. InitialiseDocument reads it and does nothing
    ''' while it is Nothing.
    ''' </summary>
    Protected mvarItemMdxCommandCData As System.Xml.XmlCDataSection
    Protected mvarItemQueryProperties As System.Xml.XmlElement
    Protected mvarItemQueryTableStyle As System.Xml.XmlElement
    Protected mvarItemQueryGraphStyle As System.Xml.XmlElement
    Protected mvarItemQueryParameters As System.Xml.XmlElement
    Protected mvarItemQueryInternalQueries As System.Xml.XmlElement
    Protected mvarItemQueryLayouts As System.Xml.XmlElement
    Protected mvarItemTableDisplayMode As System.Xml.XmlElement
    Protected mvarItemTableResultsDisplay As System.Xml.XmlElement

    Protected mvarItemQueryTableRowHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableColumnHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableExtraRowHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableExtraColumnHeaderStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableDataStyle As System.Xml.XmlElement
    Protected mvarItemQueryTableEmptyAreaStyle As System.Xml.XmlElement

    Protected mvarItemQuerySumsRightStyle As System.Xml.XmlElement
    Protected mvarItemQuerySumsBottomStyle As System.Xml.XmlElement
    Protected mvarItemQuerySumsRightBottomStyle As System.Xml.XmlElement

    Protected mvarItemQueryPercentInSetRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSetBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSetRightBottomStyle As System.Xml.XmlElement

    Protected mvarItemQueryPercentInSeriesRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSeriesBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryPercentInSeriesRightBottomStyle As System.Xml.XmlElement

    Protected mvarItemQueryMaxStyle As System.Xml.XmlElement
    Protected mvarItemQueryMinStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryAverageRightBottomStyle As System.Xml.XmlElement

    Protected mvarItemQueryRankRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryRankBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryRankRightBottomStyle As System.Xml.XmlElement

    Protected mvarItemQueryDifferenceRightStyle As System.Xml.XmlElement
    Protected mvarItemQueryDifferenceBottomStyle As System.Xml.XmlElement
    Protected mvarItemQueryDifferenceRightBottomStyle As System.Xml.XmlElement


    ''' <summary>
    ''' Timing figures for the query stages; each constructor resets them to 0.0.
    ''' </summary>
    Protected mvarQueryParseTime As Double
    Protected mvarQueryExecutionTime As Double

    Protected mvarQueryPrepareGridTime As Double
    Protected mvarQueryDisplayTime As Double
    Protected mvarQueryPrepareDataTime As Double

    ''' <summary>
    ''' Last error recorded for this query. Nothing in this file sets it.
    ''' </summary>
    Protected mvarLastErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase
    Protected mvarItemQueryExceptionsStyle As System.Xml.XmlElement
    Protected mvarItemQuerySubtotalStyle As System.Xml.XmlElement

    Protected mvarItemQueryTableRowHeaderLength As System.Xml.XmlElement
    Protected mvarItemQueryTableColumnHeaderLength As System.Xml.XmlElement


    Protected mvarItemQueryStyleType_Table As System.Xml.XmlElement
    Protected mvarItemQueryStyleType_Graph As System.Xml.XmlElement

    Protected mvarItemGraphType As System.Xml.XmlElement

    Protected mvarAxisXReversed As System.Xml.XmlElement
    Protected mvarAxisXVisible As System.Xml.XmlElement
    Protected mvarAxisYReversed As System.Xml.XmlElement
    Protected mvarAxisYVisible As System.Xml.XmlElement
    Protected mvarClusterOverlap As System.Xml.XmlElement
    Protected mvarClusterWidth As System.Xml.XmlElement
    Protected mvarDrawGradient As System.Xml.XmlElement
    Protected mvarDrawHatched As System.Xml.XmlElement
    Protected mvarGridLinesAxisX As System.Xml.XmlElement
    Protected mvarGridLinesAxisY As System.Xml.XmlElement
    Protected mvarOffset As System.Xml.XmlElement
    Protected mvarShow3D As System.Xml.XmlElement
    Protected mvarShow3DDepth As System.Xml.XmlElement
    Protected mvarShow3DElevation As System.Xml.XmlElement
    Protected mvarShow3DRotation As System.Xml.XmlElement
    Protected mvarShow3DShading As System.Xml.XmlElement
    Protected mvarShowInverted As System.Xml.XmlElement
    Protected mvarShowLabels As System.Xml.XmlElement
    Protected mvarShowLegend As System.Xml.XmlElement
    Protected mvarShowOutline As System.Xml.XmlElement
    Protected mvarShowStacked As System.Xml.XmlElement

    Protected mvarLastMeasure As System.Xml.XmlElement
    Protected mvarSchemaName As System.Xml.XmlElement
    Protected mvarItemCPGraph2DSetting As System.Xml.XmlElement
    Protected mvarShowLabelsX As System.Xml.XmlElement
    Protected mvarShowLabelsY As System.Xml.XmlElement
    Protected mvarQueryExceptions As QueryExceptions
    Protected mvarCheckParamWithMembers As Boolean
    Protected mvarItemPanelDirection As System.Xml.XmlElement
    Protected mvarItemPanelLag As System.Xml.XmlElement

    Private mmmm As String = ""
    ''' <summary>
    ''' Default MDX with each parameter's replacement token in place of its default value.
    ''' InitialiseCurrentMdx_SecureParameters writes it and InitialiseCurrentMdx reads it.
    ''' </summary>
    Public MDXparamsDefault_temp As String = ""
    ''' <summary>
    ''' Starts True, so the 2D graph setting is saved unless other code turns it off.
    ''' </summary>
    Protected mvarSaveCPGraph2DSetting As Boolean = True
    Protected mvarItemQueryMeasuresStyle As System.Xml.XmlElement
    Protected mvarItemQueryMembersStyle As System.Xml.XmlElement
    Protected mvarQueryMeasureStyles As QueryMeasureStyles
    ''' <summary>
    ''' Starts as Nothing; nothing in this file assigns it.
    ''' </summary>
    Private varExtendedConfiguration As GenericConfiguration = Nothing

    ''QueryDesigner Constructor---------------------------------------------------------------------------------
    Public Sub New(ByRef MyQueryDocumentGroup As QueryDashBoardGroup)
        ' The base constructor runs first, so the field values set below replace whatever it set.
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.QueryBase

        mvarSolution = Nothing

        mvarMdxCommand = ""
        mvarParemeterisedMdxCommand = ""

        mvarServerName = ""
        mvarDataSourceInfo = ""

        mvarDatabaseName = ""
        mvarCubeName = ""

        mvarTag = Nothing

        ' Item file and query document both come from the group's dashboard, so this query shares
        ' that document rather than loading its own file.
        mvarItemFile = MyQueryDocumentGroup.QueryDashBoard.ItemFile
        '
        mvarQueryParseTime = 0.0
        mvarQueryExecutionTime = 0.0
        '
        mvarQueryPrepareGridTime = 0.0
        mvarQueryDisplayTime = 0.0
        '
        mvarQueryPrepareDataTime = 0.0
        '
        mvarCube = Nothing
        mvarDefaultMeasure = Nothing
        ' Both collections receive this query as their owner, so they can reach it after
        ' construction.
        mvarQueryParameters = New QueryParameters(Me)
        '
        mvarHistories = New QueryHistories(Me)
        mvarQueryExceptions = New QueryExceptions()
        mvarQueryMeasureStyles = New QueryMeasureStyles()
        mvarQueryDocument = MyQueryDocumentGroup.QueryDashBoard.QueryDocument


    End Sub

    ''QueryEditor Constructor---------------------------------------------------------------------------------
    Public Sub New(ByRef MySolution As Solution)
        ' This constructor loads nothing. The overloads below chain to it and then load the
        ' settings file.
        MyBase.New()

        mvarObjectType = ObjectTypeEnum.QueryBase

        mvarSolution = MySolution

        mvarMdxCommand = ""

        mvarServerName = ""
        mvarDatabaseName = ""

        mvarCubeName = ""

        ' The solution is dereferenced here without a check, and the Nothing check on the next
        ' condition does not come first.
        mvarItemFile = MySolution.ItemFile
        '
        mvarQueryParseTime = 0.0
        mvarQueryExecutionTime = 0.0
        '
        mvarQueryPrepareGridTime = 0.0
        mvarQueryDisplayTime = 0.0
        '
        mvarQueryPrepareDataTime = 0.0
        '
        mvarCube = Nothing
        mvarDefaultMeasure = Nothing
        mvarQueryParameters = New QueryParameters(Me)

        mvarHistories = New QueryHistories(Me)
        mvarQueryExceptions = New QueryExceptions()
        mvarQueryMeasureStyles = New QueryMeasureStyles()

        ' The data source is copied only when the solution has a non-empty one, so an empty value
        ' on the solution keeps the default set in the field declaration.
        If (MySolution IsNot Nothing) AndAlso (String.IsNullOrEmpty(MySolution.DataSourceInfo) = False) Then
            mvarDataSourceInfo = MySolution.DataSourceInfo
        End If

    End Sub

    ''QueryEditor Constructor---------------------------------------------------------------------------------
    Public Sub New(ByRef MySolution As Solution, MyItemFile As String)
        ' Runs the solution constructor first, then replaces the item file it copied from the
        ' solution with the path passed in, before loading.
        Me.New(MySolution)
        mvarItemFile = MyItemFile

        ' The version switch decides the loading path. InitialiseDocument reads only the query
        ' text from the CDATA section; Init loads and parses the whole file.
        If VersionSwitch.IsStableVersion Then
            Me.InitialiseDocument()
        Else
            Me.Init()
        End If

    End Sub
    ''' <summary>
    ''' The object type picks the file extension. For example, location "Reports", name "Sales" and
    ''' QueryEditor give "Reports\Sales.editor-cfg".
    ''' </summary>
    Public Sub New(ByRef MySolution As Solution, MyItemName As String, MyItemLocation As String, Optional MyObjectType As ObjectTypeEnum = ObjectTypeEnum.QueryDesigner)
        Me.New(MySolution)

        mvarItemName = MyItemName
        mvarItemLocation = MyItemLocation

        Select Case MyObjectType
            Case ObjectTypeEnum.QueryEditor
                mvarItemFile = MyItemLocation & "\" & MyItemName & ".editor-cfg"
            Case ObjectTypeEnum.Document
                mvarItemFile = MyItemLocation & "\" & MyItemName & ".document-cfg"
            Case ObjectTypeEnum.QueryDesigner
                mvarItemFile = MyItemLocation & "\" & MyItemName & ".designer-cfg"
            Case Else
                ' Any other object type leaves the item file taken from the solution and skips
                ' loading entirely.
                Exit Sub
        End Select

        If VersionSwitch.IsStableVersion Then
            Me.InitialiseDocument()
        Else
            Me.Init()
        End If
    End Sub

    ''' <summary>
    ''' Overridable, so a derived class can replace the whole load sequence. The base version loads,
    ''' parses the root element, then rebuilds the document.
    ''' </summary>
    Protected Overridable Sub Init()
        ' LoadDoc returns Nothing when the file does not exist. The query then keeps no
        ' document and stays invalid.
        mvarQueryDocument = LoadDoc(mvarItemFile)
        If mvarQueryDocument Is Nothing Then Exit Sub

        ' The root is stored before parsing, from the document as loaded from disk.
        mvarItemRoot = mvarQueryDocument.DocumentElement

        ParseDocument(mvarQueryDocument.DocumentElement)

        ' The loaded document is replaced by the one BuildXmlDocument returns, so the field no
        ' longer refers to the instance read from disk.
        mvarQueryDocument = BuildXmlDocument(Nothing, Nothing, True, True)

        Dim dummy As Integer = 0

    End Sub
    ''' <summary>
    ''' Returns Nothing when no file exists at the path. An existing file is handed to Load, and any
    ''' exception from Load reaches the caller.
    ''' </summary>
    Private Function LoadDoc(ByVal path As String) As CubePlayerXmlDocument
        Dim doc As CubePlayerXmlDocument = Nothing

        If (IO.File.Exists(path)) Then
            doc = New CubePlayerXmlDocument()
            doc.Load(path)
        End If

        Return doc
    End Function


    Public Sub ResetCurrentMdx()

    End Sub

    ''' <summary>
    ''' Turns the token-marked default MDX into runnable MDX by putting each parameter's current
    ''' value in place of its replacement token. The result goes into MdxCommand, the parameterised
    ''' command and every parameter's MdxCurrent.
    ''' </summary>
    Public Function InitialiseCurrentMdx(Optional ByRef MyWithMembers As ArrayList = Nothing) As String
        Try

            ' With no parameter collection, or an empty one, there is nothing to substitute and
            ' the current command is returned unchanged.
            If mvarQueryParameters Is Nothing Then
                Return MdxCommand
            ElseIf mvarQueryParameters.Count <= 0 Then
                Return MdxCommand
            End If
            Dim v As Boolean = False

            Dim MdxCommandWith As String = ""
            'used for solutions
            If v Then
                MdxCommandWith = DefaultMdxCommand()
            Else
                MdxCommandWith = MDXparamsDefault_temp
            End If
            'used for settings and queryObject later
            For Each item As QueryParameter In mvarQueryParameters
                ' Replace here uses its default binary compare, so a token matches only in exactly
                ' the same case. Every occurrence of the token is replaced, not only the first.
                MdxCommandWith = Replace(MdxCommandWith, item.ReplacementDefaultValue, item.MdxParameterCurrentValue)
            Next

            ''used for settings and queryObject later
            For Each item As QueryParameter In mvarQueryParameters
                ' Each pass assigns the same finished string, so after the loop the command, the
                ' parameterised command and every parameter's MdxCurrent hold identical text.
                Me.MdxCommand = MdxCommandWith
                Me.mvarParemeterisedMdxCommand = MdxCommandWith
                item.MdxCurrent = MdxCommandWith
            Next

        Catch ex As Exception
            ' Any failure shows a fixed message box and falls through. The method then returns
            ' whatever MdxCommand held when the failure happened.
            MessageBox.Show("CurrentMDX", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return Me.MdxCommand
    End Function

    ''' <summary>
    ''' Prepares MDXparamsDefault_temp for InitialiseCurrentMdx. For each parameter it finds the
    ''' chosen occurrence of the parameter's default value in the default MDX and puts the
    ''' parameter's replacement token in its place. It does not assign MdxCommand itself.
    ''' </summary>
    Public Function InitialiseCurrentMdx_SecureParameters(Optional ByRef MyWithMembers As ArrayList = Nothing) As String
        Try

            If mvarQueryParameters Is Nothing Then
                Return MdxCommand
            ElseIf mvarQueryParameters.Count <= 0 Then
                Return MdxCommand
            End If

            Dim workingMdx As String = Me.DefaultMdxCommand

            Dim start As Integer
            Dim matchCount = 0
            Dim sMatch As Integer
            Dim xdefval As String
            Dim defaultValueLength As Integer

            ' Set before the loop so that, if a later step throws, MDXparamsDefault_temp still
            ' holds the unmarked default MDX.
            MDXparamsDefault_temp = Me.DefaultMdxCommand
            'Value Substitution
            For Each item As QueryParameter In mvarQueryParameters


                ' Both the search text and the searched text are upper-cased, so the search is
                ' case-insensitive. The later Left and Mid calls still cut the original-case
                ' string.
                xdefval = item.MdxParameterDefaultValue.ToUpper()
                sMatch = 0
                matchCount = 0
                While 1 = 1
                    ' InStr is 1-based and restarts one character past the last hit, so
                    ' overlapping occurrences are counted too. For example, a StartPosition of 2
                    ' stops at the second occurrence. A StartPosition of 0 or less can never equal
                    ' matchCount, which is at least 1, so the loop runs out of matches and start
                    ' becomes 0.
                    sMatch = InStr(sMatch + 1, workingMdx.ToUpper(), xdefval)
                    If sMatch > 0 Then
                        matchCount = matchCount + 1
                        'ok, mamy fragment, teraz jestli ta tabela
                        If item.MdxParameterStartPosition = matchCount Then
                            start = sMatch
                            Exit While
                        End If
                    Else
                        start = 0
                        Exit While
                    End If
                End While
                defaultValueLength = Len(item.MdxParameterDefaultValue)
                ' When start is 0 the requested occurrence was not found, and this parameter
                ' leaves the text and its MdxCurrent unchanged.
                If start > 0 Then
                    Select Case item.MdxParameterSubstitutionMode
                        Case QueryParameterSubstitutionModeEnumeration.Unique ' UNIQUE
                            xdefval = ""
                            ' Text before the match is kept, the replacement token and the default
                            ' wrapped in markers go in its place, and Mid resumes just after the
                            ' match. Example: in "SELECT [A] ON 0", "[A]" starts at 8 with length
                            ' 3, so Left gives "SELECT " and Mid from 11 gives " ON 0".
                            xdefval = xdefval & Left(workingMdx, start - 1)
                            ' The default value stays in the string inside the markers until
                            ' cleanup, so searches for later parameters also see and count these
                            ' marked copies.
                            xdefval = xdefval & item.ReplacementDefaultValue & "<~~ˇˇ~~>" & item.MdxParameterDefaultValue & "<~~ˇˇ~~>"
                            xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                            workingMdx = xdefval
                            item.MdxCurrent = workingMdx
                        Case QueryParameterSubstitutionModeEnumeration.Common  '"COMMON"
                            ' Common mode ignores the occurrence position and replaces every
                            ' case-insensitive match at once. Unlike the other modes, it stores
                            ' the existing MdxCommand in MdxCurrent, not the working text.
                            workingMdx = Replace(workingMdx, xdefval, item.ReplacementDefaultValue & "<~~ˇˇ~~>" & item.MdxParameterDefaultValue & "<~~ˇˇ~~>", , , CompareMethod.Text)
                            item.MdxCurrent = Me.MdxCommand
                        Case QueryParameterSubstitutionModeEnumeration.ReadOnly '"READONLY"
                            xdefval = ""
                            xdefval = xdefval & Left(workingMdx, start - 1)
                            xdefval = xdefval & item.ReplacementDefaultValue & "<~~ˇˇ~~>" & item.MdxParameterDefaultValue & "<~~ˇˇ~~>"
                            xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                            workingMdx = xdefval
                            item.MdxCurrent = workingMdx

                        Case QueryParameterSubstitutionModeEnumeration.Hidden '"HIDDEN"
                            xdefval = ""
                            xdefval = xdefval & Left(workingMdx, start - 1)
                            xdefval = xdefval & item.ReplacementDefaultValue & "<~~ˇˇ~~>" & item.MdxParameterDefaultValue & "<~~ˇˇ~~>"
                            xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                            workingMdx = xdefval
                            item.MdxCurrent = workingMdx
                    End Select
                End If
            Next

            'cleanup ~~ˇˇ~~ - remove the markers around the default values in the parameterised default query
            For Each item As QueryParameter In mvarQueryParameters
                ' Removing each marker-wrapped default leaves only the replacement tokens, which
                ' InitialiseCurrentMdx later swaps for current values.
                workingMdx = Replace(workingMdx, "<~~ˇˇ~~>" & item.MdxParameterDefaultValue & "<~~ˇˇ~~>", "", , , CompareMethod.Text)
            Next
            MDXparamsDefault_temp = workingMdx
        Catch ex As Exception
            ' On failure MDXparamsDefault_temp keeps whatever was assigned last: the unmarked
            ' default MDX, or the cleaned text if the failure came after that.
            MessageBox.Show("CurrentMDX", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return Me.MdxCommand
    End Function
    ''' <summary>
    ''' Puts current values straight into the default MDX in one pass, with no token step. Only
    ''' parameters marked as included take part, and MdxCommand and the parameterised command are
    ''' updated after each substitution.
    ''' </summary>
    Private Function InitialiseCurrentMdx_old(Optional ByRef MyWithMembers As ArrayList = Nothing) As String
        Try

            If mvarQueryParameters Is Nothing Then
                Return MdxCommand
            ElseIf mvarQueryParameters.Count <= 0 Then
                Return MdxCommand
            End If

            Dim workingMdx As String = Me.DefaultMdxCommand

            Dim start As Integer
            Dim matchCount = 0
            Dim sMatch As Integer
            Dim xdefval As String
            Dim defaultValueLength As Integer

            For Each item As QueryParameter In mvarQueryParameters
                ' Parameters not marked as included are skipped, so their default values remain in
                ' the text.
                If item.MdxParameterIsIncluded Then

                    xdefval = item.MdxParameterDefaultValue.ToUpper()
                    sMatch = 0
                    matchCount = 0
                    While 1 = 1
                        sMatch = InStr(sMatch + 1, workingMdx.ToUpper(), xdefval)
                        If sMatch > 0 Then
                            matchCount = matchCount + 1
                            'ok, mamy fragment, teraz jestli ta tabela
                            If item.MdxParameterStartPosition = matchCount Then
                                start = sMatch
                                Exit While
                            End If
                        Else
                            start = 0
                            Exit While
                        End If
                    End While
                    defaultValueLength = Len(item.MdxParameterDefaultValue)
                    If start > 0 Then
                        Select Case item.MdxParameterSubstitutionMode
                            Case QueryParameterSubstitutionModeEnumeration.Unique   '"UNIQUE"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx
                            Case QueryParameterSubstitutionModeEnumeration.Common  '"COMMON"
                                ' This Replace works on the original-case default and uses a
                                ' binary, case-sensitive compare. It can therefore miss
                                ' occurrences that the case-insensitive search above did find.
                                workingMdx = Replace(workingMdx, item.MdxParameterDefaultValue, item.MdxParameterCurrentValue, , , CompareMethod.Binary)
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = MdxCommand
                            Case QueryParameterSubstitutionModeEnumeration.ReadOnly '"READONLY"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx

                            Case QueryParameterSubstitutionModeEnumeration.Hidden   '"HIDDEN"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx
                        End Select
                    End If

                End If
            Next

            ' The normal exit returns from inside the Try; the Return after the handler is reached
            ' only after an exception.
            Return Me.MdxCommand
        Catch ex As Exception
            MessageBox.Show("CurrentMDX", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return Me.MdxCommand
    End Function

    ''' <summary>
    ''' Follows the same steps as InitialiseCurrentMdx_old: direct substitution of current values
    ''' for included parameters only, case-insensitive occurrence search, and case-sensitive
    ''' replacement in Common mode.
    ''' </summary>
    Private Function InitialiseCurrentMdx_SSRS(Optional ByRef MyWithMembers As ArrayList = Nothing) As String
        Try

            If mvarQueryParameters Is Nothing Then
                Return MdxCommand
            ElseIf mvarQueryParameters.Count <= 0 Then
                Return MdxCommand
            End If

            Dim workingMdx As String = Me.DefaultMdxCommand

            Dim start As Integer
            Dim matchCount = 0
            Dim sMatch As Integer
            Dim xdefval As String
            Dim defaultValueLength As Integer

            For Each item As QueryParameter In mvarQueryParameters
                If item.MdxParameterIsIncluded Then

                    xdefval = item.MdxParameterDefaultValue.ToUpper()
                    sMatch = 0
                    matchCount = 0
                    While 1 = 1
                        sMatch = InStr(sMatch + 1, workingMdx.ToUpper(), xdefval)
                        If sMatch > 0 Then
                            matchCount = matchCount + 1
                            'ok, mamy fragment, teraz jestli ta tabela
                            If item.MdxParameterStartPosition = matchCount Then
                                start = sMatch
                                Exit While
                            End If
                        Else
                            start = 0
                            Exit While
                        End If
                    End While
                    defaultValueLength = Len(item.MdxParameterDefaultValue)
                    If start > 0 Then
                        Select Case item.MdxParameterSubstitutionMode
                            Case QueryParameterSubstitutionModeEnumeration.Unique '"UNIQUE"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx
                            Case QueryParameterSubstitutionModeEnumeration.Common  '"COMMON"
                                ' Every case-sensitive occurrence is replaced regardless of
                                ' StartPosition, provided the case-insensitive search found the
                                ' requested occurrence at all.
                                workingMdx = Replace(workingMdx, item.MdxParameterDefaultValue, item.MdxParameterCurrentValue, , , CompareMethod.Binary)
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = MdxCommand
                            Case QueryParameterSubstitutionModeEnumeration.ReadOnly '"READONLY"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx

                            Case QueryParameterSubstitutionModeEnumeration.Hidden   '"HIDDEN"
                                xdefval = ""
                                xdefval = xdefval & Left(workingMdx, start - 1)
                                xdefval = xdefval & item.MdxParameterCurrentValue
                                xdefval = xdefval & Mid(workingMdx, start + defaultValueLength)

                                workingMdx = xdefval
                                MdxCommand = workingMdx
                                mvarParemeterisedMdxCommand = workingMdx
                                item.MdxCurrent = workingMdx
                        End Select
                    End If

                End If
            Next

            Return Me.MdxCommand
        Catch ex As Exception
            MessageBox.Show("CurrentMDX", "CP", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        End Try
        Return Me.MdxCommand
    End Function

    ''' <summary>
    ''' Reads the query text from mvarItemMdxCommandCData. When that section is not set (the
    ''' derived class did not load the file), the query text is left as it is.
    ''' </summary>
    Protected Overridable Sub InitialiseDocument()
        If mvarItemMdxCommandCData Is Nothing Then Exit Sub
        Dim text As String = mvarItemMdxCommandCData.Value
        ' The stored text goes through XMLHelper.Xml2String before being assigned, so MdxCommand
        ' receives the converted form, not the raw CDATA value.
        Me.MdxCommand = XMLHelper.Xml2String(text)
    End Sub

End Class
