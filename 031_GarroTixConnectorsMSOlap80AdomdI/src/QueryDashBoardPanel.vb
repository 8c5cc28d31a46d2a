' Keeps one dashboard panel's query definition in step with its XML element inside the dashboard
' document, and copies query settings into that element from other query objects. The second
' constructor loads the element through InitialiseDocument or Init, depending on
' VersionSwitch.IsStableVersion. InitialiseDocument caches each recognised child element in a
' field, checks that Server, Database, Cube and a CDATA MdxCommand are present, and only then
' marks the document valid. Getters read those cached elements, often after a cached string field,
' and most setters write the attribute back and save, either through QueryDashBoard.SaveDocument
' or by saving QueryDocument to mvarItemFile. The Paste overloads push another query's values
' through these setters, so the target must already be loaded and owned by a group with a
' dashboard. ChangeConnection rewrites server, database and cube names both in each parameter's
' substitution settings and in the panel's own elements.
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports System.Xml
Imports System.Windows.Forms
Imports GarroTix.Common.Version
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

''' <summary>
''' A panel sits in a QueryDashBoardGroup and reaches its dashboard, client and save routine through
''' that group. The members here marked Implements (panel type and the two table-operation strings)
''' are the IQueryDashBoardPanelStyle surface this class supplies.
''' </summary>
Public Class QueryDashBoardPanel
    Inherits QueryBase
    Implements IQueryDashBoardPanelStyle

    ''' <summary>
    ''' Element name matched in InitialiseDocument and used by ReadQueryConfiguration to create the
    ''' element when the loaded XML had none.
    ''' </summary>
    Private Const ELEMENT_LINKED_PARAMETERS As String = "LinkedParameters"
    Private Const ELEMENT_LINKED_PARAMETER As String = "LinkedParameter"
    Private Const ELEMENT_LINKED_PARAMETER_NAME As String = "LinkedParameterName"
    Private Const ELEMENT_SOURCE_PARAMETER_NAME As String = "LinkedSourceName"

    ''' <summary>
    ''' Owning group; the First/Previous/Next/Last panel properties index into its
    ''' QueryDashBoardPanels, and QueryDashBoard and Client are reached through it, so every saving
    ''' setter needs it to be set.
    ''' </summary>
    Private mvarQueryDashBoardGroup As QueryDashBoardGroup
    ''' <summary>
    ''' The PanelType child element; its attribute named "value" holds the enum name. When it is
    ''' Nothing the getter reports Unknown and the setter creates it on demand.
    ''' </summary>
    Private mvarItemPanelType As XmlElement

    ''' <summary>
    ''' In-memory linked parameters, emptied together with their XML element by
    ''' RemoveLinkedParameters.
    ''' </summary>
    Private mvarLinkedParameters As QueryParameters
    ''' <summary>
    ''' The LinkedParameters child element, taken from the loaded XML in InitialiseDocument or
    ''' created and appended by ReadQueryConfiguration.
    ''' </summary>
    Private mvarLinkedParametersItem As XmlElement

    Private mvarRunningMdxCommand As String
    ''' <summary>
    ''' Lag value mirrored in the root element's "Lag" attribute; it starts at 0 and is read back in
    ''' InitialiseDocument only when that attribute is the third one on the root.
    ''' </summary>
    Private mvarLag As Integer

    ''' <summary>
    ''' Sets up the panel without any XML; callers that have an element use the two-argument
    ''' overload, which chains here first so the group and object type are set before loading
    ''' starts.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoardGroup As QueryDashBoardGroup)
        MyBase.New(MyQueryDashBoardGroup)
        mvarObjectType = ObjectTypeEnum.QueryDashboardPanel
        mvarQueryDashBoardGroup = MyQueryDashBoardGroup
        mvarLag = 0
    End Sub

    ''' <summary>
    ''' The root element must be stored before loading, because both InitialiseDocument and Init
    ''' read mvarItemRoot and return or fail when it is Nothing.
    ''' </summary>
    Public Sub New(ByRef MyQueryDashBoardGroup As QueryDashBoardGroup, ByVal MyItemRoot As XmlElement)
        Me.New(MyQueryDashBoardGroup)
        mvarItemRoot = MyItemRoot
        ' The switch picks between the field-by-field loader in this class (InitialiseDocument)
        ' and the base parse-and-rebuild path (Init); both read the same element.
        If VersionSwitch.IsStableVersion Then
            InitialiseDocument()
        Else
            Init()
        End If
    End Sub
    ''' <summary>
    ''' Parses the root element and then rebuilds the XML from what was parsed. Any exception from
    ''' either step is swallowed, so a malformed element leaves the panel partly loaded and the
    ''' caller gets no error.
    ''' </summary>
    Protected Overrides Sub Init()
        Try
            ParseDocument(mvarItemRoot)
            BuildXmlDocument(mvarItemRoot, Nothing, True, True)
        Catch

        End Try
    End Sub

    ''' <summary>
    ''' Writes the MDX text into the first MdxCommand element found anywhere under rootElement. With
    ''' parameters the unsubstituted DefaultMdxCommand is stored instead of the current MdxCommand.
    ''' Three cases: no element, so one is created with a CDATA child; an element with children,
    ''' whose first child is overwritten; an empty element, which gets a new CDATA child. The same
    ''' document is returned so calls can be chained.
    ''' </summary>
    Public Overrides Function BuildMdxCommand(ByVal document As CubePlayerXmlDocument, ByVal rootElement As System.Xml.XmlElement) As CubePlayerXmlDocument
        Dim sValue As String = ""
        If HasParameters = True Then
            sValue = DefaultMdxCommand
        Else
            sValue = MdxCommand
        End If
        ' GetElementsByTagName searches all descendants in document order, and Item(0) yields
        ' Nothing when there is no match, which is what the next test relies on.
        Dim tnCube As XmlElement = DirectCast(rootElement.GetElementsByTagName("MdxCommand").Item(0), XmlElement)
        If tnCube Is Nothing Then
            tnCube = document.CreateElement("MdxCommand")
            rootElement.AppendChild(tnCube)
            Dim mdxCommandCData As XmlCDataSection = document.CreateCDataSection(sValue)
            tnCube.AppendChild(mdxCommandCData)
        ElseIf tnCube.ChildNodes.Count > 0 Then
            ' Assumes the first child is a CDATA section; a plain text child makes this DirectCast
            ' throw InvalidCastException.
            Dim mdxCommandCData As XmlCDataSection = DirectCast(tnCube.ChildNodes(0), XmlCDataSection)
            mdxCommandCData.Data = sValue
        Else
            Dim mdxCommandCData As XmlCDataSection = document.CreateCDataSection(sValue)
            tnCube.AppendChild(mdxCommandCData)
        End If
        Return document
    End Function

    Public Overrides Function BuildAdditionalSettings(ByVal document As CubePlayerXmlDocument, ByVal rootElement As System.Xml.XmlElement) As CubePlayerXmlDocument
        Dim tnPanelType As XmlElement = DirectCast(rootElement.GetElementsByTagName("PanelType").Item(0), XmlElement)
        If tnPanelType Is Nothing Then
            tnPanelType = document.CreateElement("PanelType")
            rootElement.AppendChild(tnPanelType)
        End If
        tnPanelType.SetAttribute("value", QueryDashBoardPanelType.ToString)
        rootElement.SetAttribute("Lag", Lag.ToString)
        Return document
    End Function

    Protected Overrides Sub ParseMdxCommand(ByVal rootElement As System.Xml.XmlElement)
        'mdx command
        Dim name As String = rootElement.Name
        ' Takes InnerText of the first MdxCommand descendant, which for a CDATA child is the raw
        ' MDX text. When no such element exists Item(0) is Nothing and reading InnerText throws
        ' NullReferenceException.
        MdxCommand = rootElement.GetElementsByTagName("MdxCommand").Item(0).InnerText
    End Sub

    Protected Overrides Sub ParseAdditionalSettings(ByVal rootElement As System.Xml.XmlElement)
        ' Reads the first attribute of PanelType whatever its name, unlike the
        ' QueryDashBoardPanelType getter, which insists on "value". Enum.Parse throws
        ' ArgumentException for a name that is not a QueryPanelTypeEnum member.
        Dim sPanelType As String = rootElement.GetElementsByTagName("PanelType").Item(0).Attributes.Item(0).InnerText
        Dim PanelType As QueryPanelTypeEnum = CType(System.Enum.Parse(GetType(QueryPanelTypeEnum), sPanelType), QueryPanelTypeEnum)
        Me.QueryDashBoardPanelType = PanelType
        ' GetAttribute returns an empty string when "Lag" is absent, and Integer.Parse then throws
        ' FormatException, so this parser needs the attribute to be present and numeric.
        Dim myLag As Integer = Integer.Parse(rootElement.GetAttribute("Lag").ToString)
        Me.Lag = myLag
    End Sub

#Region "Parameters"

    ''' <summary>
    ''' Runs the base configuration read first, then makes sure a LinkedParameters element exists so
    ''' later linked-parameter writes have a parent. The element is created through
    ''' mvarQueryDocument, so that document must already be set; failures are swallowed.
    ''' </summary>
    Protected Overrides Sub ReadQueryConfiguration()
        MyBase.ReadQueryConfiguration()
        Try
            If mvarLinkedParametersItem Is Nothing Then
                mvarLinkedParametersItem = mvarQueryDocument.CreateElement(ELEMENT_LINKED_PARAMETERS)
                mvarItemRoot.AppendChild(mvarLinkedParametersItem)
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region

    ''' <summary>
    ''' Validates the root element and caches its children. The panel starts out invalid; any early
    ''' Return leaves mvarIsValidDocument False and also skips MyBase.InitialiseDocument, because
    ''' Return leaves the method before the code after End Try. An exception is caught instead, so
    ''' the base call still runs, with the document still marked invalid.
    ''' </summary>
    Protected Overrides Sub InitialiseDocument()
        Try
            mvarIsValidDocument = False
            If mvarItemRoot Is Nothing Then Return
            ' The root must be named QueryDashBoardPanel, its first attribute must be "name", and
            ' that name must be non-blank; a name that sits in a later attribute position fails
            ' the test.
            If mvarItemRoot.Name <> "QueryDashBoardPanel" Then Return
            If mvarItemRoot.Attributes.Count <= 0 Then Return
            If Not mvarItemRoot.Attributes.Item(0).Name.Equals("name") Then Return
            mvarItemName = mvarItemRoot.Attributes("name").Value
            If mvarItemName.Trim.Equals("") Then Return
            If mvarItemRoot.ChildNodes.Count <= 0 Then Return
            ' The loop variable is typed XmlElement, so a comment or text node among the children
            ' throws InvalidCastException; the Catch below then leaves the panel invalid.
            For Each tmpItemRoot As XmlElement In mvarItemRoot.ChildNodes
                ' Each recognised child name stores its element in a field. A repeated element
                ' overwrites the earlier one, except QuerySubtotalStyle where the first occurrence
                ' is kept; unrecognised names are ignored.
                Select Case tmpItemRoot.Name
                    Case "PanelDirection"
                        mvarItemPanelDirection = tmpItemRoot
                    Case "PanelLag"
                        mvarItemPanelLag = tmpItemRoot
                    ' Server, datasourceinfo, Database and Cube must carry "name" as their first
                    ' attribute; otherwise loading stops and the panel stays invalid. Note the
                    ' lowercase element name for the data source.
                    Case "Server"
                        If tmpItemRoot.Attributes.Count <= 0 Then Return
                        If Not tmpItemRoot.Attributes(0).Name = "name" Then Return
                        mvarItemServer = tmpItemRoot
                    Case "datasourceinfo"
                        If tmpItemRoot.Attributes.Count <= 0 Then Return
                        If Not tmpItemRoot.Attributes(0).Name = "name" Then Return
                        mvarItemDataSourceInfo = tmpItemRoot
                    Case "Database"
                        If tmpItemRoot.Attributes.Count <= 0 Then Return
                        If Not tmpItemRoot.Attributes(0).Name = "name" Then Return
                        mvarItemDatabase = tmpItemRoot
                    Case "Cube"
                        If tmpItemRoot.Attributes.Count <= 0 Then Return
                        If Not tmpItemRoot.Attributes(0).Name = "name" Then Return
                        mvarItemCube = tmpItemRoot
                    Case "PanelType"
                        mvarItemPanelType = tmpItemRoot
                    ' An MdxCommand without children ends loading as invalid; when present, its
                    ' first child must be a CDATA section or the DirectCast throws.
                    Case "MdxCommand"
                        mvarItemMdxCommand = tmpItemRoot
                        If mvarItemMdxCommand.ChildNodes Is Nothing Then Return
                        If mvarItemMdxCommand.ChildNodes.Count <= 0 Then Return
                        mvarItemMdxCommandCData = DirectCast(mvarItemMdxCommand.ChildNodes.Item(0), XmlCDataSection)
                    Case "QueryInternalQueries"
                        mvarItemQueryInternalQueries = tmpItemRoot
                    Case "QueryParameters"
                        mvarItemQueryParameters = tmpItemRoot
                    Case "QueryLayouts"
                        mvarItemQueryLayouts = tmpItemRoot
                    Case "NonEmptyCrossjoin"
                        mvarItemNonEmptyCrossJoin = tmpItemRoot
                    Case "DiscardEmptyRows"
                        mvarItemDiscardEmptyRows = tmpItemRoot
                    Case "DiscardEmptyColumns"
                        mvarItemDiscardEmptyColumns = tmpItemRoot
                    Case "AllowOnlyDistinctMembers"
                        mvarItemAllowOnlyDistinctMembers = tmpItemRoot
                    Case "MeasureInColumn"
                        mvarItemMeasureInColumn = tmpItemRoot
                    Case "AutoExecution"
                        mvarItemAutoExecution = tmpItemRoot
                    Case "Show2DGraph"
                        mvarItemShow2DGraph = tmpItemRoot
                    Case "ShowCurrentmemberGraph"
                        mvarItemShowCurrentmemberGraph = tmpItemRoot
                    Case "TableDisplayMode"
                        mvarItemTableDisplayMode = tmpItemRoot
                    Case "TableResultsDisplay"
                        mvarItemTableResultsDisplay = tmpItemRoot
                    Case "TableRowHeaderStyle"
                        mvarItemQueryTableRowHeaderStyle = tmpItemRoot
                    Case "TableColumnHeaderStyle"
                        mvarItemQueryTableColumnHeaderStyle = tmpItemRoot
                    Case "TableExtraRowHeaderStyle"
                        mvarItemQueryTableExtraRowHeaderStyle = tmpItemRoot
                    Case "TableExtraColumnHeaderStyle"
                        mvarItemQueryTableExtraColumnHeaderStyle = tmpItemRoot
                    Case "DataStyle"
                        mvarItemQueryTableDataStyle = tmpItemRoot
                    Case "EmptyArea"
                        mvarItemQueryTableEmptyAreaStyle = tmpItemRoot

                    Case "QuerySumsRightStyle"
                        mvarItemQuerySumsRightStyle = tmpItemRoot
                    Case "QuerySumsBottomStyle"
                        mvarItemQuerySumsBottomStyle = tmpItemRoot
                    Case "QuerySumsRightBottomStyle"
                        mvarItemQuerySumsRightBottomStyle = tmpItemRoot
                    Case "QueryPercentInSetRightStyle"
                        mvarItemQueryPercentInSetRightStyle = tmpItemRoot
                    Case "QueryPercentInSetBottomStyle"
                        mvarItemQueryPercentInSetBottomStyle = tmpItemRoot
                    Case "QueryPercentInSetRightBottomStyle"
                        mvarItemQueryPercentInSetRightBottomStyle = tmpItemRoot
                    Case "QueryPercentInSeriesRightStyle"
                        mvarItemQueryPercentInSeriesRightStyle = tmpItemRoot
                    Case "QueryPercentInSeriesBottomStyle"
                        mvarItemQueryPercentInSeriesBottomStyle = tmpItemRoot
                    Case "QueryPercentInSeriesRightBottomStyle"
                        mvarItemQueryPercentInSeriesRightBottomStyle = tmpItemRoot
                    Case "QueryMaxStyle"
                        mvarItemQueryMaxStyle = tmpItemRoot
                    Case "QueryMinStyle"
                        mvarItemQueryMinStyle = tmpItemRoot
                    Case "QueryAverageRightStyle"
                        mvarItemQueryAverageRightStyle = tmpItemRoot
                    Case "QueryAverageBottomStyle"
                        mvarItemQueryAverageBottomStyle = tmpItemRoot
                    Case "QueryAverageRightBottomStyle"
                        mvarItemQueryAverageRightBottomStyle = tmpItemRoot
                    Case "QueryRankRightStyle"
                        mvarItemQueryRankRightStyle = tmpItemRoot
                    Case "QueryRankBottomStyle"
                        mvarItemQueryRankBottomStyle = tmpItemRoot
                    Case "QueryRankRightBottomStyle"
                        mvarItemQueryRankRightBottomStyle = tmpItemRoot
                    Case "QueryDifferenceRightStyle"
                        mvarItemQueryDifferenceRightStyle = tmpItemRoot
                    Case "QueryDifferenceBottomStyle"
                        mvarItemQueryDifferenceBottomStyle = tmpItemRoot
                    Case "QueryDifferenceRightBottomStyle"
                        mvarItemQueryDifferenceRightBottomStyle = tmpItemRoot
                    Case "QuerySubtotalStyle"
                        ' Only the first QuerySubtotalStyle element is kept, so a later duplicate
                        ' cannot replace it.
                        If mvarItemQuerySubtotalStyle Is Nothing Then
                            mvarItemQuerySubtotalStyle = tmpItemRoot
                        End If
                    Case "TableRowHeaderLength"
                        mvarItemQueryTableRowHeaderLength = tmpItemRoot
                    Case "TableColumnHeaderLength"
                        mvarItemQueryTableColumnHeaderLength = tmpItemRoot
                    Case "GraphType"
                        mvarItemGraphType = tmpItemRoot
                    Case "GraphShowLegend"
                        mvarShowLegend = tmpItemRoot
                    Case "GraphShowLabels"
                        mvarShowLabels = tmpItemRoot
                    Case "GraphShowLabelsX"
                        mvarShowLabelsX = tmpItemRoot
                    Case "GraphShowLabelsY"
                        mvarShowLabelsY = tmpItemRoot
                    Case "GraphShowInverted"
                        mvarShowInverted = tmpItemRoot
                    Case "GraphShowOutline"
                        mvarShowOutline = tmpItemRoot
                    Case "GraphShowStacked"
                        mvarShowStacked = tmpItemRoot
                    Case "GraphDrawGradient"
                        mvarDrawGradient = tmpItemRoot
                    Case "GraphDrawHatched"
                        mvarDrawHatched = tmpItemRoot
                    Case "GraphGridLinesAxisX"
                        mvarGridLinesAxisX = tmpItemRoot
                    Case "GraphGridLinesAxisY"
                        mvarGridLinesAxisY = tmpItemRoot
                    Case "GraphAxisXReversed"
                        mvarAxisXReversed = tmpItemRoot
                    Case "GraphAxisXVisible"
                        mvarAxisXVisible = tmpItemRoot
                    Case "GraphAxisYReversed"
                        mvarAxisYReversed = tmpItemRoot
                    Case "GraphAxisYVisible"
                        mvarAxisYVisible = tmpItemRoot
                    Case "GraphShow3D"
                        mvarShow3D = tmpItemRoot
                    Case "GraphShow3DDepth"
                        mvarShow3DDepth = tmpItemRoot
                    Case "GraphShow3DElevation"
                        mvarShow3DElevation = tmpItemRoot
                    Case "GraphShow3DRotation"
                        mvarShow3DRotation = tmpItemRoot
                    Case "GraphShow3DShading"
                        mvarShow3DShading = tmpItemRoot
                    Case "GraphClusterOverlap"
                        mvarClusterOverlap = tmpItemRoot
                    Case "GraphClusterWidth"
                        mvarClusterWidth = tmpItemRoot
                    Case "GraphOffset"
                        mvarOffset = tmpItemRoot
                    Case "GraphLastMeasure"
                        mvarLastMeasure = tmpItemRoot
                    Case "GraphSchemaName"
                        mvarSchemaName = tmpItemRoot
                    ' The element name is taken from the CPGraph2DSetting type's name, so renaming
                    ' that class changes which element is matched here.
                    Case GetType(CPGraph2DSetting).Name
                        mvarItemCPGraph2DSetting = tmpItemRoot
                    Case "QueryExceptionsStyles"
                        mvarItemQueryExceptionsStyle = tmpItemRoot
                    Case ELEMENT_LINKED_PARAMETERS
                        mvarLinkedParametersItem = tmpItemRoot
                    Case "Comments"
                        mvarItemComments = tmpItemRoot
                    Case "QueryMeasuresStyles"
                        mvarItemQueryMeasuresStyle = tmpItemRoot
                    Case "QueryMembersStyles"
                        mvarItemQueryMembersStyle = tmpItemRoot
                    Case "AllMembers"
                        mvarItemAllMembers = tmpItemRoot
                    Case "ShortNames"
                        mvarItemShortNames = tmpItemRoot
                    Case "MeasurePosition"
                        mvarItemMeasurePosition = tmpItemRoot
                    Case "AkBool"
                        mvarItemAkBool = tmpItemRoot
                    Case "DoWeHaveAverage"
                        mvarDoWeHaveAverage = tmpItemRoot
                    Case "DoWeHaveSum"
                        mvarDoWeHaveSum = tmpItemRoot
                    Case "IsPivotTable"
                        mvarIsPivotTable = tmpItemRoot
                    Case "IsMixedTable"
                        mvarIsMixedTable = tmpItemRoot
                    Case "AkString"
                        mvarItemAkString = tmpItemRoot
                    Case "TableOperationsListPacked"
                        mvarTableOperationsListPacked = tmpItemRoot
                    Case "TableOperationsBaseMDX"
                        mvarTableOperationsBaseMDX = tmpItemRoot
                    Case "CellProperties"
                        mvarItemUseCellProperties = tmpItemRoot
                    Case "MGDefault"
                        mvarItemIsMGDefault = tmpItemRoot

                    Case "CELL_BACK_COLOR"
                        mvarCELL_BACK_COLOR = tmpItemRoot
                    Case "CELL_FORE_COLOR"
                        mvarCELL_FORE_COLOR = tmpItemRoot
                    Case "CELL_FONT_SIZE"
                        mvarCELL_FONT_SIZE = tmpItemRoot
                    Case "CELL_FONT_FLAG"
                        mvarCELL_FONT_FLAG = tmpItemRoot
                    Case "CELL_VALUE"
                        mvarCELL_VALUE = tmpItemRoot
                    Case "CELL_FORMATTED_VALUE"
                        mvarCELL_FORMATTED_VALUE = tmpItemRoot
                    Case "CELL_ORDINAL"
                        mvarCELL_CELL_ORDINAL = tmpItemRoot
                    Case "CELL_FORMAT_STRING"
                        mvarCELL_FORMAT_STRING = tmpItemRoot
                    Case "CELL_EVALUATION_LIST"
                        mvarCELL_CELL_EVALUATION_LIST = tmpItemRoot
                    Case "CELL_NON_EMPTY_BEHAVIOR"
                        mvarCELL_NON_EMPTY_BEHAVIOR = tmpItemRoot
                    Case "CELL_SOLVE_ORDER"
                        mvarCELL_SOLVE_ORDER = tmpItemRoot
                End Select
            Next
            ' After the scan these four elements and the MDX CDATA are required; datasourceinfo
            ' and PanelType are optional and their getters fall back to "" and Unknown.
            If mvarItemServer Is Nothing Then Return
            If mvarItemDatabase Is Nothing Then Return
            If mvarItemCube Is Nothing Then Return
            If mvarItemMdxCommand Is Nothing Then Return
            If mvarItemMdxCommandCData Is Nothing Then Return

            ' Reading the configuration before saving means a LinkedParameters element created
            ' there is included in the save.
            ReadQueryConfiguration()

            ' The document is saved and marked valid before the Lag attribute is handled, so a Lag
            ' attribute added below stays in memory until the next save.
            QueryDashBoard.SaveDocument()
            mvarIsValidDocument = True
            ' With exactly two root attributes the current lag (0 from the constructor) is
            ' appended as a third "Lag" attribute. With more than two, the lag is read only when
            ' the third attribute is named Lag and non-empty; for name, one other attribute and
            ' Lag="5", mvarLag becomes 5. XmlConvert.ToInt32 throws on non-integer text, and that
            ' is swallowed by the Catch.
            If mvarItemRoot.Attributes.Count = 2 Then 'NOVI DOKUMENT

                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            ElseIf mvarItemRoot.Attributes.Count > 2 Then
                If mvarItemRoot.Attributes(2).Name.Equals("Lag") Then
                    If mvarItemRoot.Attributes("Lag").Value <> "" Then
                        mvarLag = Xml.XmlConvert.ToInt32(mvarItemRoot.Attributes("Lag").Value)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

        ' The base initialisation runs on normal completion and after a caught exception, but not
        ' after any of the early Returns above.
        MyBase.InitialiseDocument()

    End Sub

    ''' <summary>
    ''' The getter returns "" unless the AkString element exists with a first attribute named
    ''' "value" whose text is not blank; the value is returned untrimmed. The setter writes the
    ''' attribute, updates ItemAkString and saves QueryDocument to mvarItemFile, a different save
    ''' path from QueryDashBoard.SaveDocument. It needs the element to exist; unlike
    ''' QueryDashBoardPanelType, nothing is created on demand.
    ''' </summary>
    Public Property AkString() As String
        Get
            If mvarItemAkString Is Nothing Then Return ""
            If mvarItemAkString.Attributes.Count <= 0 Then Return ""
            If Not mvarItemAkString.Attributes(0).Name = "value" Then Return ""
            If mvarItemAkString.Attributes(0).Value Is Nothing Then Return ""
            If mvarItemAkString.Attributes(0).Value.Trim = "" Then Return ""

            Return mvarItemAkString.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            mvarItemAkString.SetAttribute("value", Value)
            ItemAkString = Value
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property
    ''' <summary>
    ''' Same read rules as AkString: "" unless the element's first attribute is a non-blank "value".
    ''' The setter writes the attribute, updates itemTableOperationsBaseMDX and saves to
    ''' mvarItemFile; it needs the TableOperationsBaseMDX element to have been loaded.
    ''' </summary>
    Public Property TableOperationsBaseMDX() As String Implements IQueryDashBoardPanelStyle.TableOperationsBaseMDX

        Get
            If mvarTableOperationsBaseMDX Is Nothing Then Return ""
            If mvarTableOperationsBaseMDX.Attributes.Count <= 0 Then Return ""
            If Not mvarTableOperationsBaseMDX.Attributes(0).Name = "value" Then Return ""
            If mvarTableOperationsBaseMDX.Attributes(0).Value Is Nothing Then Return ""
            If mvarTableOperationsBaseMDX.Attributes(0).Value.Trim = "" Then Return ""
            Return mvarTableOperationsBaseMDX.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            mvarTableOperationsBaseMDX.SetAttribute("value", Value)
            itemTableOperationsBaseMDX = Value
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the TableOperationsListPacked element's "value" attribute with the same
    ''' blank checks as AkString, saving to mvarItemFile on set; the element must already exist for
    ''' the setter to work.
    ''' </summary>
    Public Property TableOperationsListPacked() As String Implements IQueryDashBoardPanelStyle.TableOperationsListPacked
        Get
            If mvarTableOperationsListPacked Is Nothing Then Return ""
            If mvarTableOperationsListPacked.Attributes.Count <= 0 Then Return ""
            If Not mvarTableOperationsListPacked.Attributes(0).Name = "value" Then Return ""
            If mvarTableOperationsListPacked.Attributes(0).Value Is Nothing Then Return ""
            If mvarTableOperationsListPacked.Attributes(0).Value.Trim = "" Then Return ""
            Return mvarTableOperationsListPacked.Attributes(0).Value
        End Get
        Set(ByVal Value As String)
            mvarTableOperationsListPacked.SetAttribute("value", Value)
            ItemAkString = Value
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public ReadOnly Property FirstQueryDocumentPanel() As QueryDashBoardPanel
        Get
            ' The group's first panel, which may be this panel itself.
            Return Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(0)
        End Get
    End Property

    ''' <summary>
    ''' Finds this panel by reference in the group's list and returns the one before it. For panels
    ''' [A, B, C] with Me = B it returns A; for A, or for a panel not in the list, it returns
    ''' Nothing. The search is linear in the number of panels.
    ''' </summary>
    Public ReadOnly Property PreviousQueryDocumentPanel() As QueryDashBoardPanel
        Get
            For i As Integer = 0 To Me.QueryDashBoardGroup.QueryDashBoardPanels.Count - 1
                If Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(i) Is Me Then
                    If i > 0 Then
                        Return Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(i - 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Mirror of PreviousQueryDocumentPanel: for [A, B, C] with Me = B it returns C, and for C it
    ''' returns Nothing because the index check stops at the last position.
    ''' </summary>
    Public ReadOnly Property NextQueryDocumentPanel() As QueryDashBoardPanel
        Get
            For i As Integer = 0 To Me.QueryDashBoardGroup.QueryDashBoardPanels.Count - 1
                If Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(i) Is Me Then
                    If i < Me.QueryDashBoardGroup.QueryDashBoardPanels.Count - 1 Then
                        Return Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(i + 1)
                    End If
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property LastQueryDocumentPanel() As QueryDashBoardPanel
        Get
            ' Index Count - 1 of the group's list, which is this panel when it is the only one.
            Return Me.QueryDashBoardGroup.QueryDashBoardPanels.Item(Me.QueryDashBoardGroup.QueryDashBoardPanels.Count - 1)
        End Get
    End Property
    Public ReadOnly Property QueryDashBoardGroup() As QueryDashBoardGroup
        Get
            Return mvarQueryDashBoardGroup
        End Get

    End Property
    Public ReadOnly Property QueryDashBoard() As QueryDashBoard
        Get
            ' Every saving setter in this class goes through this property, so a panel whose group
            ' has no dashboard throws on the first property write.
            Return mvarQueryDashBoardGroup.QueryDashBoard
        End Get
    End Property

    ''' <summary>
    ''' Built on the first read and cached while the field is non-empty; this getter never clears
    ''' it. Timings are therefore the values at the moment of first read, and later runs or
    ''' connection changes do not show until the field is reset to "".
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            If mvarShortTooltip = "" Then
                mvarShortTooltip = "Server : " + ServerName + vbCrLf
                mvarShortTooltip += "Database : " + DatabaseName + vbCrLf
                mvarShortTooltip += "Cube : " + CubeName + vbCrLf
                mvarShortTooltip += "Type : " + QueryDashBoardPanelType.ToString + vbCrLf
                mvarShortTooltip += "--------------------------" + vbCrLf
                mvarShortTooltip += "Parse time : " + mvarQueryParseTime.ToString + vbCrLf
                mvarShortTooltip += "Execution time : " + mvarQueryExecutionTime.ToString + vbCrLf
                mvarShortTooltip += "Prepare time : " + mvarQueryPrepareGridTime.ToString + vbCrLf
                mvarShortTooltip += "Display time : " + mvarQueryDisplayTime.ToString + vbCrLf
                mvarShortTooltip += "Prepar Data time : " + mvarQueryPrepareDataTime.ToString
            End If
            Return mvarShortTooltip
        End Get
    End Property

    Public Overrides ReadOnly Property LongTooltip() As String
        Get
            ' Returns the stored field as is; nothing in this class builds it.
            Return mvarLongTooltip
        End Get
    End Property
    ''' <summary>
    ''' Holds the first MDX ever assigned through MdxCommand (captured with the IsFirstPass flag),
    ''' so it keeps the original query even after later edits.
    ''' </summary>
    Dim sMDXstringOriginal As String = ""

    Public Property MDXstringOriginal() As String
        Get
            Return sMDXstringOriginal
        End Get
        Set(value As String)
            sMDXstringOriginal = value
        End Set
    End Property
    ''' <summary>
    ''' Write-once: the first assignment is stored and MDXWith flips to False, so every later
    ''' assignment is silently ignored.
    ''' </summary>
    Dim sMDXWithstringOriginal As String = ""
    Dim MDXWith As Boolean = True
    Public Property MDXWithStringOriginal() As String
        Get
            Return sMDXWithstringOriginal
        End Get
        Set(ByVal value As String)
            If MDXWith = True Then
                sMDXWithstringOriginal = value
                MDXWith = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same write-once rule as MDXWithStringOriginal, guarded by the MDXWhere flag.
    ''' </summary>
    Dim MDXWhere As Boolean = True
    Dim sMDXWhereStringOriginal As String = ""
    Public Property MDXWhereStringOriginal() As String
        Get
            Return sMDXWhereStringOriginal
        End Get
        Set(ByVal value As String)
            If MDXWhere = True Then
                sMDXWhereStringOriginal = value
                MDXWhere = False
            End If
        End Set
    End Property
    ''' <summary>
    ''' Unlike the WITH and WHERE originals this one has no guard, so the last assignment wins.
    ''' </summary>
    Dim sMDXFromStringOriginal As String = ""
    Public Property MDXFromStringOriginal() As String
        Get
            Return sMDXFromStringOriginal
        End Get
        Set(ByVal value As String)
            sMDXFromStringOriginal = value
        End Set
    End Property
    ''' <summary>
    ''' The getter lazily copies the text from the MdxCommand CDATA into the base value the first
    ''' time the base value is empty, then returns the base value; with no CDATA or an empty one it
    ''' returns "" and caches nothing. The setter updates the base value, the CDATA when loaded, and
    ''' the dashboard file.
    ''' </summary>
    Public Overrides Property MdxCommand() As String
        Get
            Dim myReturn As String
            If String.IsNullOrEmpty(MyBase.MdxCommand) Then
                myReturn = ""
                If mvarItemMdxCommandCData Is Nothing Then Return myReturn
                If mvarItemMdxCommandCData.Value = "" Then Return myReturn
                myReturn = mvarItemMdxCommandCData.Value
                MyBase.MdxCommand = myReturn
            End If
            Return MyBase.MdxCommand
        End Get
        Set(ByVal Value As String)
            MyBase.MdxCommand = Value

            If Not mvarItemMdxCommandCData Is Nothing Then
                mvarItemMdxCommandCData.Value = Value
            End If
            ' Only the first assignment after construction is recorded as MDXstringOriginal; for
            ' example, setting "A" then "B" leaves MDXstringOriginal = "A" and MdxCommand = "B".
            If IsFirstPass = True Then
                Me.MDXstringOriginal = Value
                IsFirstPass = False
            End If
            ' Each assignment saves the whole dashboard, so the Paste overloads, which set many
            ' properties in a row, save many times.
            QueryDashBoard.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Declared after the property that reads it; field initialisers still run at construction, so
    ''' it is True before any assignment.
    ''' </summary>
    Dim IsFirstPass As Boolean = True

    ''' <summary>
    ''' A non-empty cached name wins over the XML; otherwise the Server element's first attribute is
    ''' read, provided it is named "name". The setter updates the cache, writes the attribute when
    ''' the element exists, and saves the dashboard even when it does not.
    ''' </summary>
    Public Overrides Property ServerName() As String
        Get
            If Not String.IsNullOrEmpty(mvarServerName) Then Return mvarServerName
            Dim myReturn As String = ""
            If mvarItemServer Is Nothing Then Return ""
            If mvarItemServer.Attributes.Count <= 0 Then Return ""
            If Not mvarItemServer.Attributes(0).Name = "name" Then Return ""
            myReturn = mvarItemServer.Attributes(0).Value
            Return myReturn
        End Get
        Set(ByVal Value As String)
            mvarServerName = Value
            If Not mvarItemServer Is Nothing Then
                mvarItemServer.SetAttribute("name", Value)
            End If
            QueryDashBoard.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as ServerName, but Nothing is normalised to "" both when reading the attribute
    ''' and when setting, so callers always get a non-null string.
    ''' </summary>
    Public Overrides Property DataSourceInfo() As String
        Get
            If Not String.IsNullOrEmpty(mvarDataSourceInfo) Then Return mvarDataSourceInfo
            Dim myReturn As String = ""
            If mvarItemDataSourceInfo Is Nothing Then Return ""
            If mvarItemDataSourceInfo.Attributes.Count <= 0 Then Return ""
            If Not mvarItemDataSourceInfo.Attributes(0).Name = "name" Then Return ""
            myReturn = mvarItemDataSourceInfo.Attributes(0).Value
            If String.IsNullOrEmpty(myReturn) Then myReturn = ""
            Return myReturn
        End Get
        Set(ByVal Value As String)
            If String.IsNullOrEmpty(Value) Then Value = ""
            mvarDataSourceInfo = Value
            If Not mvarItemDataSourceInfo Is Nothing Then
                mvarItemDataSourceInfo.SetAttribute("name", Value)
            End If
            QueryDashBoard.SaveDocument()
        End Set
    End Property
    ''' <summary>
    ''' Same cache-then-XML pattern as ServerName, for the Database element.
    ''' </summary>
    Public Overrides Property DatabaseName() As String
        Get
            If Not String.IsNullOrEmpty(mvarDatabaseName) Then Return mvarDatabaseName
            Dim myReturn As String = ""
            If mvarItemDatabase Is Nothing Then Return ""
            If mvarItemDatabase.Attributes.Count <= 0 Then Return ""
            If Not mvarItemDatabase.Attributes(0).Name = "name" Then Return ""
            myReturn = mvarItemDatabase.Attributes(0).Value
            Return myReturn
        End Get
        Set(ByVal Value As String)
            mvarDatabaseName = Value
            If Not mvarItemDatabase Is Nothing Then
                mvarItemDatabase.SetAttribute("name", Value)
            End If
            QueryDashBoard.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Same cache-then-XML pattern as ServerName, for the Cube element. ChangeConnection writes
    ''' both the cache field and the attribute directly, without going through this setter.
    ''' </summary>
    Public Overrides Property CubeName() As String
        Get

            If Not String.IsNullOrEmpty(mvarCubeName) Then Return mvarCubeName

            Dim myReturn As String = ""
            If mvarItemCube Is Nothing Then Return myReturn
            If mvarItemCube.Attributes.Count <= 0 Then Return myReturn
            If Not mvarItemCube.Attributes(0).Name = "name" Then Return myReturn
            myReturn = mvarItemCube.Attributes(0).Value
            Return myReturn
        End Get
        Set(ByVal Value As String)
            mvarCubeName = Value
            If Not mvarItemCube Is Nothing Then
                mvarItemCube.SetAttribute("name", Value)
            End If
            QueryDashBoard.SaveDocument()
        End Set
    End Property

    ''' <summary>
    ''' Fetches the cube once through the client, using the current server, database and cube names,
    ''' and caches it in mvarCube. mvarLastErrorInfo is cleared on every read and then handed to the
    ''' lookup. If the lookup yields Nothing, nothing is cached and the next read tries again.
    ''' </summary>
    Public Overrides ReadOnly Property Cube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            mvarLastErrorInfo = Nothing
            If Not mvarCube Is Nothing Then Return mvarCube
            If Not Client Is Nothing Then
                mvarCube = Client.InteropAdomdServerClient.Cube(ServerName, DatabaseName, CubeName, mvarLastErrorInfo, True, Nothing)
            End If
            If Not mvarCube Is Nothing Then
                Return mvarCube
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Reading Cube first fills mvarCube, which the rest of the getter uses directly. The first
    ''' measure flagged MemberDefault is cached; when none is flagged the result is Nothing and the
    ''' scan is repeated on the next read.
    ''' </summary>
    Public Overrides ReadOnly Property DefaultMeasure() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        Get
            If Cube Is Nothing Then Return Nothing
            If Not mvarDefaultMeasure Is Nothing Then Return mvarDefaultMeasure
            If mvarCube.Measures Is Nothing Then Return Nothing
            If mvarCube.Measures.Count <= 0 Then Return Nothing
            Dim oMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            For Each oMeasure In mvarCube.Measures

                If oMeasure.MemberDefault Then
                    mvarDefaultMeasure = oMeasure
                    Exit For
                End If
            Next
            If mvarDefaultMeasure IsNot Nothing Then
                Return mvarDefaultMeasure
            Else
                Return Nothing
            End If
        End Get
    End Property


    Public Overrides ReadOnly Property Client() As Client
        Get
            ' Comes from the owning dashboard, so every panel on a dashboard uses the same client
            ' for cube lookups.
            Return QueryDashBoard.Client
        End Get
    End Property

    ''' <summary>
    ''' The setter mirrors the value into the root's "Lag" attribute but does not save; the change
    ''' reaches disk with the next save of the document. A missing root is swallowed, leaving only
    ''' the field updated.
    ''' </summary>
    Property Lag() As Integer
        Get
            Return mvarLag
        End Get
        Set(ByVal Value As Integer)
            mvarLag = Value
            Try
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            Catch ex As Exception

            End Try

        End Set
    End Property

    Public Sub OnLagChanged(ByVal lag As Decimal)
        ' Convert.ToInt32 on a Decimal rounds to the nearest integer with halves going to the even
        ' number: 2.5 becomes 2, 3.5 becomes 4, and 2.6 becomes 3.
        Me.Lag = Convert.ToInt32(lag)
    End Sub

    ''' <summary>
    ''' The getter returns Unknown unless PanelType has a non-blank first attribute named "value";
    ''' then "Table" and "Graph2D" map to their members and any other text maps to Unknown. The
    ''' setter creates the element on demand, appends it at the end of the root, and saves the
    ''' dashboard.
    ''' </summary>
    Public Property QueryDashBoardPanelType() As QueryPanelTypeEnum Implements IQueryDashBoardPanelStyle.QueryDashBoardPanelType
        Get
            If mvarItemPanelType Is Nothing Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes.Count <= 0 Then Return QueryPanelTypeEnum.Unknown
            If Not mvarItemPanelType.Attributes(0).Name = "value" Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes(0).Value Is Nothing Then Return QueryPanelTypeEnum.Unknown
            If mvarItemPanelType.Attributes(0).Value.Trim = "" Then Return QueryPanelTypeEnum.Unknown
            Dim sValue As String = mvarItemPanelType.Attributes(0).Value
            If sValue = QueryPanelTypeEnum.Unknown.ToString Then
                Return QueryPanelTypeEnum.Unknown
            ElseIf sValue = QueryPanelTypeEnum.Table.ToString Then
                Return QueryPanelTypeEnum.Table
            ElseIf sValue = QueryPanelTypeEnum.Graph2D.ToString Then
                Return QueryPanelTypeEnum.Graph2D
            Else
                Return QueryPanelTypeEnum.Unknown
            End If
        End Get
        Set(ByVal value As QueryPanelTypeEnum)
            If mvarItemPanelType Is Nothing Then
                mvarItemPanelType = QueryDocument.CreateElement("PanelType")
                mvarItemRoot.AppendChild(mvarItemPanelType)
            End If
            mvarItemPanelType.SetAttribute("value", value.ToString)
            QueryDashBoard.SaveDocument()
        End Set
    End Property

#Region "Parameters"

    ''' <summary>
    ''' XmlElement.RemoveAll drops both the children and the attributes of LinkedParameters, but it
    ''' runs only when there are children, so an element with attributes and no children keeps them.
    ''' The in-memory list is cleared as well; nothing is saved here, and errors are swallowed.
    ''' </summary>
    Public Sub RemoveLinkedParameters()
        Try
            If Not mvarLinkedParametersItem Is Nothing Then
                If Not mvarLinkedParametersItem.ChildNodes Is Nothing Then
                    If mvarLinkedParametersItem.ChildNodes.Count > 0 Then
                        mvarLinkedParametersItem.RemoveAll()
                    End If
                End If
                If Not mvarLinkedParameters Is Nothing Then mvarLinkedParameters.Clear()
            End If
        Catch ex As Exception

        End Try
    End Sub

#End Region


#Region "Paste"
    ''' <summary>
    ''' The panel's whole element as text, or "" when no element is loaded.
    ''' </summary>
    Public Function GetOuterXML() As String
        Dim MyReturn As String = ""
        If mvarItemRoot Is Nothing Then Return MyReturn
        Return mvarItemRoot.OuterXml
    End Function
    ''' <summary>
    ''' Only the children of the panel's element as text, without the root's own attributes, or ""
    ''' when no element is loaded.
    ''' </summary>
    Public Function GetInnerXML() As String
        Dim MyReturn As String = ""
        If mvarItemRoot Is Nothing Then Return MyReturn
        Return mvarItemRoot.InnerXml
    End Function
    ''' <summary>
    ''' Copies a designer query into this panel. MyIncludeMdx, when non-empty, replaces the source
    ''' MDX, and the default MDX is set afterwards so it equals whatever MDX was pasted. Connection
    ''' names go through the saving setters, then styles, graph settings, exceptions, extended
    ''' configuration and comments follow. Steps outside a Try, such as AkString, let an exception
    ''' end the paste part way.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryDesigner, Optional ByVal MyIncludeMdx As String = "", Optional MyIncludeExceptions As Boolean = True)


        Dim MySource As QueryDesigner = Nothing
        MySource = MySourceUlaz

        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        DataSourceInfo = MySource.DataSourceInfo
        If MyIncludeMdx = "" Then
            MdxCommand = MySource.MdxCommand
        Else
            MdxCommand = MyIncludeMdx
        End If

        mvarDefaultMdxCommand = MdxCommand

        mvarCube = MySource.Cube
        QueryDisplayMode = MySource.QueryDisplayMode


        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryStyleType_Table = MySource.QueryStyleType_Table
        ' Measure styles are copied inside their own Try so a failure there does not stop the
        ' remaining steps.
        Try
            CopyMEasureStyles(MySource.QueryMeasureStyles)
        Catch ex As Exception

        End Try
        AkString = MySource.AkString


        ' All graph settings share one Try, so a failure in one setter skips every setting after
        ' it, including the switch to a Graph2D panel.
        Try
            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph
            ' A source showing a 2D graph turns this panel into a Graph2D panel; otherwise the
            ' panel type is left as it was.
            If Show2DGraph Then
                QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D
            End If
        Catch ex As Exception

        End Try
        ' Existing exceptions are cleared first. MyIncludeExceptions controls only the XML copy;
        ' the object copy through KopirajExceptione below runs whenever the source has exceptions.
        If Not (QueryExceptions Is Nothing) AndAlso QueryExceptions.Count > 0 Then
            RemoveExceptions(True)
        End If
        If MyIncludeExceptions = True Then
            SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
        End If
        If Not (MySource.QueryExceptions Is Nothing) AndAlso MySource.QueryExceptions.Count > 0 Then
            ' The label passed here appears only in the error messages KopirajExceptione shows.
            KopirajExceptione(MySource.QueryExceptions, "Designer")
        End If


        ' Extended configuration, comments, measure style XML and graph style XML are copied last,
        ' all in one Try.
        Try

            SetExtendedConfigurationForPaste(MySource)
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Replaces this panel's measure style list with the source's entries. It counts the non-null
    ''' target entries, removes that many by index from the end (for three entries: indexes 2, 1,
    ''' 0), then adds each non-null source entry. When the target list is Nothing nothing happens; a
    ''' Nothing source makes the For Each throw, which the Catch swallows after the target has
    ''' already been emptied.
    ''' </summary>
    Private Sub CopyMEasureStyles(ByVal MySourceQueryMeasureStyles As QueryMeasureStyles)
        Try

            Dim oQueryMeasureStyle As QueryMeasureStyle = Nothing
            Dim icount As Integer = 0
            If Not (QueryMeasureStyles Is Nothing) Then
                For Each oQueryMeasureStyle In QueryMeasureStyles
                    If Not oQueryMeasureStyle Is Nothing Then
                        icount += 1
                    End If
                Next
                For indexQueryMeasureStyle As Integer = icount - 1 To 0 Step -1
                    oQueryMeasureStyle = QueryMeasureStyles.Item(indexQueryMeasureStyle)
                    QueryMeasureStyles.Remove(oQueryMeasureStyle)
                Next
                For Each oQueryMeasureStyle In MySourceQueryMeasureStyles
                    If Not oQueryMeasureStyle Is Nothing Then
                        QueryMeasureStyles.Add(oQueryMeasureStyle)
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Copies a query editor into this panel. Unlike the other overloads, the default MDX comes
    ''' from the source's own DefaultMdxCommand rather than from the pasted MdxCommand. Styles and
    ''' graph settings are copied as in the designer overload, then exceptions, parameters with
    ''' their clones, WITH-member settings, extended configuration and comments.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryEditor)
        Dim MySource As QueryEditor = Nothing
        MySource = MySourceUlaz
        Dim sTest As String
        If MySourceUlaz.IsExceptionDefined = True AndAlso Not MySource Is MySourceUlaz Then
            For Each oQueryException As QueryException In MySourceUlaz.QueryExceptions
                MySource.QueryExceptions.Add(oQueryException)
            Next

        End If
        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        DataSourceInfo = MySource.DataSourceInfo
        mvarDefaultMdxCommand = MySource.DefaultMdxCommand
        MdxCommand = MySource.MdxCommand

        mvarCube = MySource.Cube
        QueryDisplayMode = MySource.QueryDisplayMode


        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryStyleType_Table = MySource.QueryStyleType_Table
        Try
            CopyMEasureStyles(MySource.QueryMeasureStyles)
        Catch ex As Exception

        End Try
        AkString = MySource.AkString
        Try

            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
        Catch ex As Exception

        End Try
        ' sTest becomes "Obrisano" once existing exceptions have been removed here, and passing
        ' that label makes KopirajExceptione skip its own removal step; otherwise the label reads
        ' "QueryEditor2".
        sTest = "QueryEditor2"
        If Not (QueryExceptions Is Nothing) Then
            RemoveExceptions(True)
            sTest = "Obrisano"
        End If
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
        If Not (MySource.QueryExceptions Is Nothing) Then
            If MySource.QueryExceptions.Count > 0 Then
                KopirajExceptione(MySource.QueryExceptions, sTest)
            End If
        End If

        ' Parameter MDX is copied first; the parameter objects are cloned with this panel as their
        ' owner, and the target list is cleared only when the source reports parameters, so a
        ' source without parameters leaves the existing ones in place.
        SetParametersMdx(MySource.GetParameterMdx)
        If MySource.HasParameters Then
            Dim targetQueryParameters As QueryParameters = QueryParameters
            targetQueryParameters.Clear()
            Dim targetQueryParameter As QueryParameter = Nothing
            For Each sourceQueryParameter As QueryParameter In MySource.QueryParameters
                targetQueryParameter = sourceQueryParameter.Clone(Me)
                targetQueryParameters.Add(targetQueryParameter)
            Next
        End If
        Try
            ' For each source parameter with WITH members, the target parameter of the same
            ' MdxParameterName receives the source's WithMembers collection itself and the panel's
            ' CheckParamWithMembers flag is set; parameters with no name match are skipped.
            If MySource.CheckParamWithMembers = True Then
                If Not (MySource.QueryParameters Is Nothing) AndAlso MySource.QueryParameters.Count > 0 Then
                    Dim oSourceQueryParameter As QueryParameter
                    For Each oSourceQueryParameter In MySource.QueryParameters
                        If Not (oSourceQueryParameter.WithMembers Is Nothing) AndAlso oSourceQueryParameter.WithMembers.Count > 0 Then

                            If Not (QueryParameters Is Nothing) AndAlso QueryParameters.Count > 0 Then
                                Dim oQueryParameter1 As QueryParameter = Nothing
                                oQueryParameter1 = QueryParameters.Item(oSourceQueryParameter.MdxParameterName)
                                If Not oQueryParameter1 Is Nothing Then
                                    CheckParamWithMembers = True
                                    oQueryParameter1.WithMembers = oSourceQueryParameter.WithMembers
                                End If

                            End If

                        End If
                    Next
                End If
            End If

            ' The extended-configuration copy has its own Try so its failure does not undo the
            ' WITH-member step above.
            Try
                SetExtendedConfigurationForPaste(MySource)
            Catch ex As Exception

            End Try

        Catch ex As Exception

        End Try


        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try

    End Sub
    Private Sub SetExtendedConfigurationForPaste1(ByVal MySource As QueryStaticReportPanel)
        Dim extendedConfiguration As String = Nothing
        Dim extendedConfigurationNode As XmlNode = MySource.ItemRoot.SelectSingleNode("ExtendedConfiguration")
        If (Not extendedConfigurationNode Is Nothing) Then
            extendedConfiguration = extendedConfigurationNode.InnerText
        End If
        extendedConfigurationNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If (extendedConfigurationNode Is Nothing) Then
            extendedConfigurationNode = mvarQueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(extendedConfigurationNode)
        End If
        If (Not extendedConfiguration Is Nothing) Then
            extendedConfigurationNode.InnerXml = String.Format("<![CDATA[{0}]]>", extendedConfiguration)
        End If
    End Sub
    ''' <summary>
    ''' Copies the text of the source's direct ExtendedConfiguration child into this panel's direct
    ''' child of that name, creating the target element when missing. The text is wrapped as CDATA,
    ''' so "a&lt;b" is stored as &lt;![CDATA[a&lt;b]]&gt; and reads back as "a&lt;b"; text
    ''' containing "]]&gt;" makes the InnerXml parse throw. A source without the element still
    ''' leaves an empty target element behind.
    ''' </summary>
    Private Sub SetExtendedConfigurationForPaste(ByVal MySource As QueryBase)
        Dim extendedConfiguration As String = Nothing
        Dim extendedConfigurationNode As XmlNode = MySource.ItemRoot.SelectSingleNode("ExtendedConfiguration")
        If (Not extendedConfigurationNode Is Nothing) Then
            extendedConfiguration = extendedConfigurationNode.InnerText
        End If
        extendedConfigurationNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
        If (extendedConfigurationNode Is Nothing) Then
            extendedConfigurationNode = mvarQueryDocument.CreateElement("ExtendedConfiguration")
            mvarItemRoot.AppendChild(extendedConfigurationNode)
        End If
        If (Not extendedConfiguration Is Nothing) Then
            extendedConfigurationNode.InnerXml = String.Format("<![CDATA[{0}]]>", extendedConfiguration)
        End If
    End Sub
    ''' <summary>
    ''' Copies a query editor with a chosen MDX. IncludeParameters = True takes the editor's
    ''' DefaultMdxCommand and ignores MySourceMdx; otherwise MySourceMdx is used. Parameter MDX and
    ''' cloned parameters are copied further down whatever IncludeParameters says. This is the only
    ''' overload that also copies the two table-operation strings.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryEditor, ByVal MySourceMdx As String, Optional ByVal IncludeParameters As Boolean = False)


        Dim MySource As QueryEditor = Nothing
        MySource = MySourceUlaz

        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        DataSourceInfo = MySource.DataSourceInfo
        If IncludeParameters Then
            MdxCommand = MySource.DefaultMdxCommand
        Else
            MdxCommand = MySourceMdx
        End If
        mvarDefaultMdxCommand = MdxCommand

        Dim oCube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing

        mvarCube = MySource.Cube
        mvarCube = oCube
        mvarServerName = MySource.ServerName
        mvarDatabaseName = MySource.DatabaseName
        mvarCubeName = MySource.CubeName
        mvarDataSourceInfo = MySource.DataSourceInfo
        Try
            SetExtendedConfigurationForPaste(MySource)
        Catch ex As Exception

        End Try

        QueryDisplayMode = MySource.QueryDisplayMode


        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QueryStyleType_Table = MySource.QueryStyleType_Table
        ' These setters need the TableOperationsListPacked and TableOperationsBaseMDX elements to
        ' have been loaded, and neither call is inside a Try.
        TableOperationsListPacked = MySource.TableOperationsListPacked
        TableOperationsBaseMDX = MySource.TableOperationsBaseMDX
        AkString = MySource.AkString
        Try

            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph
            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
            If Show2DGraph Then
                QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D
            End If
        Catch ex As Exception

        End Try

        If Not (QueryExceptions Is Nothing) AndAlso QueryExceptions.Count > 0 Then
            RemoveExceptions(True)
        End If
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)

        If Not (MySource.QueryExceptions Is Nothing) Then
            If MySource.QueryExceptions.Count > 0 Then
                KopirajExceptione(MySource.QueryExceptions, "QueryEditor1")
            End If
        End If

        ' Same parameter copy as the editor overload: parameter MDX first, then clones owned by
        ' this panel replace the list only when the source has parameters.
        SetParametersMdx(MySource.GetParameterMdx)
        If MySource.HasParameters Then
            Dim targetQueryParameters As QueryParameters = QueryParameters
            targetQueryParameters.Clear()
            Dim targetQueryParameter As QueryParameter = Nothing
            For Each sourceQueryParameter As QueryParameter In MySource.QueryParameters
                targetQueryParameter = sourceQueryParameter.Clone(Me)
                targetQueryParameters.Add(targetQueryParameter)
            Next
        End If

        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try

        ' Here the object-level measure styles are copied after the measure style XML, the reverse
        ' of the other overloads.
        Try
            CopyMEasureStyles(MySource.QueryMeasureStyles)
        Catch ex As Exception

        End Try

        ' Set again at the end so the default matches the final MdxCommand after every setter
        ' above has run.
        mvarDefaultMdxCommand = MdxCommand
    End Sub
    ''' <summary>
    ''' Copies a static report panel. The cube object comes from mycube rather than the source, so
    ''' with the default Nothing the Cube property looks it up again by name on next use. The panel
    ''' type is taken from the source's QueryStaticReportType before the graph settings may switch
    ''' it to Graph2D.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryStaticReportPanel, Optional ByVal mycube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing)

        Dim MySource As QueryStaticReportPanel = Nothing
        MySource = MySourceUlaz

        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        DataSourceInfo = MySource.DataSourceInfo
        mvarCube = mycube
        mvarCubeName = MySource.CubeName
        mvarServerName = MySource.ServerName
        mvarDatabaseName = MySource.DatabaseName
        mvarDataSourceInfo = MySource.DataSourceInfo
        MdxCommand = MySource.MdxCommand
        mvarDefaultMdxCommand = MdxCommand

        QueryDisplayMode = MySource.QueryDisplayMode
        QueryDashBoardPanelType = MySource.QueryStaticReportType

        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QueryStyleType_Table = MySource.QueryStyleType_Table
        ' The same extended-configuration copy that SetExtendedConfigurationForPaste performs,
        ' written out inline for this source type.
        Try
            Dim extendedConfiguration As String = Nothing
            Dim extendedConfigurationNode As XmlNode = MySource.ItemRoot.SelectSingleNode("ExtendedConfiguration")
            If (Not extendedConfigurationNode Is Nothing) Then
                extendedConfiguration = extendedConfigurationNode.InnerText
            End If
            extendedConfigurationNode = mvarItemRoot.SelectSingleNode("ExtendedConfiguration")
            If (extendedConfigurationNode Is Nothing) Then
                extendedConfigurationNode = mvarQueryDocument.CreateElement("ExtendedConfiguration")
                mvarItemRoot.AppendChild(extendedConfigurationNode)
            End If
            If (Not extendedConfiguration Is Nothing) Then
                extendedConfigurationNode.InnerXml = String.Format("<![CDATA[{0}]]>", extendedConfiguration)
            End If
        Catch ex As Exception

        End Try
        Try
            CopyMEasureStyles(MySource.QueryMeasureStyles)
        Catch ex As Exception

        End Try
        Try

            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph
            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
            If Show2DGraph Then
                QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D
            End If

        Catch ex As Exception

        End Try

        If Not (QueryExceptions Is Nothing) AndAlso QueryExceptions.Count > 0 Then
            RemoveExceptions(True)
        End If
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)

        If Not (MySource.QueryExceptions Is Nothing) Then
            If MySource.QueryExceptions.Count > 0 Then
                ' mycube is passed on together with the label shown in error messages.
                KopirajExceptione(MySource.QueryExceptions, "StaticRpanel", mycube)
            End If
        End If


        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try
        mvarDefaultMdxCommand = MdxCommand
    End Sub

    ''' <summary>
    ''' Copies a history entry. Connection names, the cube object and measure styles come from the
    ''' entry's Parent, while MDX, display and table settings come from the entry itself. No graph
    ''' settings or parameters are copied, and the exception XML is not set here; only exception
    ''' objects are rebuilt.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryHistory)


        Dim MySource As QueryHistory = Nothing
        MySource = MySourceUlaz
        Dim oQueryEditor As QueryEditor = Nothing

        If TypeOf (MySource.Parent) Is QueryEditor Then

        End If
        ServerName = MySource.Parent.ServerName
        DatabaseName = MySource.Parent.DatabaseName
        CubeName = MySource.Parent.CubeName
        DataSourceInfo = MySource.Parent.DataSourceInfo
        MdxCommand = MySource.MdxCommand
        mvarDefaultMdxCommand = MdxCommand

        mvarCube = MySource.Parent.Cube
        QueryDisplayMode = MySource.QueryDisplayMode


        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryTableEmptyAreaStyle = MySource.Parent.QueryTableEmptyAreaStyle
        ' Builds QueryMeasures from the parent's measure styles and registers them through
        ' AddMeasureStyles, then CopyMEasureStyles replaces the style list with the parent's
        ' entries.
        Try

            Dim oQueryMeasures As QueryMeasures
            Dim oQueryMeasure As QueryMeasure
            oQueryMeasures = New QueryMeasures
            Dim oQueryMeasureStyle As QueryMeasureStyle
            For Each oQueryMeasureStyle In MySource.Parent.QueryMeasureStyles
                oQueryMeasure = New QueryMeasure
                oQueryMeasure = New QueryMeasure
                oQueryMeasure.MeasureCaption = oQueryMeasureStyle.Caption
                oQueryMeasure.MeasureName = oQueryMeasureStyle.UniqueName
                oQueryMeasure.Style = oQueryMeasureStyle.Style
                oQueryMeasure.Display = oQueryMeasureStyle.Display
                oQueryMeasures.Add(oQueryMeasure)
            Next
            AddMeasureStyles(oQueryMeasures)
            CopyMEasureStyles(MySource.Parent.QueryMeasureStyles)
        Catch ex As Exception

        End Try

        AkString = MySource.AkString
        If Not (QueryExceptions Is Nothing) AndAlso QueryExceptions.Count > 0 Then
            RemoveExceptions(True)
        End If
        If Not (MySource.QueryExceptions Is Nothing) Then
            If MySource.QueryExceptions.Count > 0 Then
                KopirajExceptione(MySource.QueryExceptions, "QueryHistory")
            End If
        End If

        ' When the parent is a query editor, the table styles set above are overwritten with the
        ' editor's own values; only QueryTableResultsMode still comes from the history entry. The
        ' editor's extended configuration is copied too.
        If TypeOf (MySource.Parent) Is QueryEditor Then
            oQueryEditor = DirectCast(MySource.Parent, QueryEditor)
            If Not oQueryEditor Is Nothing Then
                QueryTableResultsMode = MySource.QueryTableResultsMode
                QueryTableRowHeaderStyle = oQueryEditor.QueryTableRowHeaderStyle
                QueryTableColumnHeaderStyle = oQueryEditor.QueryTableColumnHeaderStyle
                QueryTableExtraRowHeaderStyle = oQueryEditor.QueryTableExtraRowHeaderStyle
                QueryTableExtraColumnHeaderStyle = oQueryEditor.QueryTableExtraColumnHeaderStyle
                QueryTableDataStyle = oQueryEditor.QueryTableDataStyle
                QueryTableEmptyAreaStyle = oQueryEditor.QueryTableEmptyAreaStyle

                QuerySumsRightStyle = oQueryEditor.QuerySumsRightStyle
                QuerySumsBottomStyle = oQueryEditor.QuerySumsBottomStyle
                QuerySumsRightBottomStyle = oQueryEditor.QuerySumsRightBottomStyle
                QueryPercentInSetRightStyle = oQueryEditor.QueryPercentInSetRightStyle
                QueryPercentInSetBottomStyle = oQueryEditor.QueryPercentInSetBottomStyle
                QueryPercentInSetRightBottomStyle = oQueryEditor.QueryPercentInSetRightBottomStyle
                QueryPercentInSeriesRightStyle = oQueryEditor.QueryPercentInSeriesRightStyle
                QueryPercentInSeriesBottomStyle = oQueryEditor.QueryPercentInSeriesBottomStyle
                QueryPercentInSeriesRightBottomStyle = oQueryEditor.QueryPercentInSeriesRightBottomStyle
                QueryMaxStyle = oQueryEditor.QueryMaxStyle
                QueryMinStyle = oQueryEditor.QueryMinStyle
                QueryAverageRightStyle = oQueryEditor.QueryAverageRightStyle
                QueryAverageBottomStyle = oQueryEditor.QueryAverageBottomStyle
                QueryAverageRightBottomStyle = oQueryEditor.QueryAverageRightBottomStyle
                QueryRankRightStyle = oQueryEditor.QueryRankRightStyle
                QueryRankBottomStyle = oQueryEditor.QueryRankBottomStyle
                QueryRankRightBottomStyle = oQueryEditor.QueryRankRightBottomStyle
                QueryDifferenceRightStyle = oQueryEditor.QueryDifferenceRightStyle
                QueryDifferenceBottomStyle = oQueryEditor.QueryDifferenceBottomStyle
                QueryDifferenceRightBottomStyle = oQueryEditor.QueryDifferenceRightBottomStyle
                QuerySubtotalStyle = oQueryEditor.QuerySubtotalStyle

                QueryTableRowHeaderLength = oQueryEditor.QueryTableRowHeaderLength
                QueryTableColumnHeaderLength = oQueryEditor.QueryTableColumnHeaderLength
                QueryTableEmptyAreaStyle = oQueryEditor.QueryTableEmptyAreaStyle
                Try
                    SetExtendedConfigurationForPaste(oQueryEditor)
                Catch ex As Exception

                End Try
            End If
        End If

    End Sub
    ''' <summary>
    ''' Rebuilds this panel's exceptions from MyExeptions. Unless KogaKopiram is "Obrisano",
    ''' existing exceptions are removed first, and copying proceeds only when the target list is
    ''' then empty. KogaKopiram appears only in the error message. Nothing happens for a Nothing or
    ''' empty source.
    ''' </summary>
    Public Sub KopirajExceptione(ByVal MyExeptions As QueryExceptions, Optional ByVal KogaKopiram As String = "??", Optional ByVal mycube As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube = Nothing)
        If Not (MyExeptions Is Nothing) AndAlso MyExeptions.Count > 0 Then
            If KogaKopiram <> "Obrisano" Then
                If QueryExceptions.Count > 0 Then
                    RemoveExceptions(True)
                End If
            End If
            If QueryExceptions.Count <= 0 AndAlso MyExeptions.Count > 0 Then

                Dim oQueryException As QueryException
                Dim oQueryMeasure As QueryMeasure
                Dim oMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
                Dim icountQueryException As Integer = 0
                ' The cube lookup sits outside the per-item Try, so a Cube that resolves to
                ' Nothing throws out to the caller; errors inside the Try show a message and the
                ' loop goes on.
                For Each oQueryException In MyExeptions
                    oMeasure = Cube.MeasureFromUniqueName(oQueryException.ItemUniqueName)
                    oQueryMeasure = Nothing
                    ' When the cube knows the measure, caption and unique name come from the cube;
                    ' otherwise they come from the exception's own ItemName and ItemUniqueName.
                    ' The limits and empty-cell flag always come from the exception.
                    If Not (oMeasure Is Nothing) Then
                        Try
                            oQueryMeasure = New QueryMeasure
                            oQueryMeasure.MeasureCaption = oMeasure.Caption
                            oQueryMeasure.MeasureName = oMeasure.UniqueName
                            oQueryMeasure.IsExceptionDefined = True
                            oQueryMeasure.MaximumValue = oQueryException.MaxValue
                            oQueryMeasure.MinimumValue = oQueryException.MinValue
                            oQueryMeasure.ExcludeEmptyCells = oQueryException.ExcludeEmptyCells
                            oQueryMeasure.ResetExceptionsMeasure(oQueryException.MaxValue, oQueryException.MinValue, True, True, "", "")
                            ' The fourth argument is True only for the first member added
                            ' successfully, because the counter grows after a successful add; with
                            ' three exceptions where the first fails, the second is the one passed
                            ' True.
                            AddExceptionMember(oQueryMeasure, oQueryException.MaxStyle, oQueryException.MinStyle, (icountQueryException = 0), True, "")
                            icountQueryException = icountQueryException + 1
                        Catch ex As Exception
                            MessageBox.Show("Copy Exceptions: Paste " & KogaKopiram & " to DBPanel" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try
                    Else
                        Try
                            oQueryMeasure = New QueryMeasure
                            oQueryMeasure.MeasureCaption = oQueryException.ItemName
                            oQueryMeasure.MeasureName = oQueryException.ItemUniqueName
                            oQueryMeasure.IsExceptionDefined = True
                            oQueryMeasure.MaximumValue = oQueryException.MaxValue
                            oQueryMeasure.MinimumValue = oQueryException.MinValue
                            oQueryMeasure.ExcludeEmptyCells = oQueryException.ExcludeEmptyCells
                            oQueryMeasure.ResetExceptionsMeasure(oQueryException.MaxValue, oQueryException.MinValue, True, True, "", "")
                            AddExceptionMember(oQueryMeasure, oQueryException.MaxStyle, oQueryException.MinStyle, (icountQueryException = 0), True, "")
                            icountQueryException = icountQueryException + 1
                        Catch ex As Exception

                            MessageBox.Show("Copy Exceptions: Paste " & KogaKopiram & " to DBPanel" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                        End Try

                    End If
                Next
            End If

            If IsExceptionDefined Then
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies another dashboard panel with its own MDX and panel type. The measure style copy sits
    ''' inside the graph Try, so a failure in an earlier graph setter skips it. Parameter MDX is
    ''' copied but no parameter objects are cloned, and no extended configuration is copied in this
    ''' overload.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryDashBoardPanel)
        Dim MySource As QueryDashBoardPanel = Nothing
        MySource = MySourceUlaz
        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        DataSourceInfo = MySource.DataSourceInfo
        mvarCube = MySource.Cube

        MdxCommand = MySource.MdxCommand
        mvarDefaultMdxCommand = MdxCommand
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryDashBoardPanelType = MySource.QueryDashBoardPanelType

        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QueryStyleType_Table = MySource.QueryStyleType_Table

        AkString = MySource.AkString
        Try
            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            Show2DGraph = MySource.Show2DGraph
            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
            Try
                CopyMEasureStyles(MySource.QueryMeasureStyles)
            Catch ex As Exception

            End Try

            If Show2DGraph Then
                QueryDashBoardPanelType = QueryPanelTypeEnum.Graph2D
            End If
        Catch ex As Exception

        End Try

        If Not (QueryExceptions Is Nothing) AndAlso QueryExceptions.Count > 0 Then
            RemoveExceptions(True)
        End If
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)

        If Not (MySource.QueryExceptions Is Nothing) Then
            If MySource.QueryExceptions.Count > 0 Then
                KopirajExceptione(MySource.QueryExceptions, "QueryDBPanel1")
            End If
        End If
        SetParametersMdx(MySource.GetParameterMdx)
        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A clipboard entry whose Tag is exactly a QueryDashBoardPanel (GetType Is matches the exact
    ''' type only, not subclasses) is delegated to the three-argument panel Paste without
    ''' exceptions. Otherwise the entry's XML replaces the children of this panel's element; the
    ''' root's own attributes, such as name and Lag, stay. The element is reloaded, and the
    ''' connection and MDX are then taken from the entry's Level and MDX.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryClipBoardMember)
        Try
            If Not (MySource.Tag Is Nothing) Then
                If MySource.Tag.GetType Is GetType(QueryDashBoardPanel) Then
                    Me.Paste(DirectCast(MySource.Tag, QueryDashBoardPanel), MySource.MdxCommand, False)
                    mvarDefaultMdxCommand = MdxCommand
                    Return
                End If
            End If
            mvarItemRoot.InnerXml = MySource.InnerXML
            If VersionSwitch.IsStableVersion Then
                InitialiseDocument()
            Else
                Init()
            End If
            ServerName = MySource.Level.Server.NetworkName
            DatabaseName = MySource.Level.Database.Name
            CubeName = MySource.Level.Cube.Name
            MdxCommand = MySource.MdxCommand
            mvarDefaultMdxCommand = MdxCommand
            ' The pasted element's exception and parameter MDX are cleared, so a clipboard entry
            ' never brings these along; all errors in this overload are swallowed.
            SetQueryExceptionsInnerXML("")
            SetParametersMdx("")
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Same as the one-argument clipboard Paste, except that a non-empty MyMdxCommand replaces the
    ''' entry's MDX in both the delegated and the XML paths.
    ''' </summary>
    Public Sub Paste(ByRef MySource As QueryClipBoardMember, ByVal MyMdxCommand As String)
        Try
            If Not (MySource.Tag Is Nothing) AndAlso MySource.Tag.GetType Is GetType(QueryDashBoardPanel) Then

                Me.Paste(DirectCast(MySource.Tag, QueryDashBoardPanel), MyMdxCommand, False)
                mvarDefaultMdxCommand = MdxCommand
                Return
            End If
            mvarItemRoot.InnerXml = MySource.InnerXML
            If VersionSwitch.IsStableVersion Then
                InitialiseDocument()
            Else
                Init()
            End If
            ServerName = MySource.Level.Server.NetworkName
            DatabaseName = MySource.Level.Database.Name
            CubeName = MySource.Level.Cube.Name

            If MyMdxCommand <> "" Then
                MdxCommand = MyMdxCommand
            Else
                MdxCommand = MySource.MdxCommand
            End If
            SetQueryExceptionsInnerXML("")
            SetParametersMdx("")
            mvarDefaultMdxCommand = MdxCommand
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Copies another dashboard panel with the given MDX. Existing exceptions are removed whenever
    ''' the list exists, and the label then becomes "Obrisano" so KopirajExceptione does not remove
    ''' again. The exception XML is always copied, but exception objects are rebuilt only when
    ''' MyIncludeExceptions is True, which the clipboard overloads leave False. Show2DGraph is not
    ''' copied, so the panel type stays as copied from the source.
    ''' </summary>
    Public Sub Paste(ByRef MySourceUlaz As QueryDashBoardPanel, ByVal MyMdxCommand As String, Optional ByVal MyIncludeExceptions As Boolean = False)
        Dim MySource As QueryDashBoardPanel = Nothing

        MySource = MySourceUlaz
        ServerName = MySource.ServerName
        DatabaseName = MySource.DatabaseName
        CubeName = MySource.CubeName
        mvarCube = MySource.Cube
        DataSourceInfo = MySource.DataSourceInfo
        MdxCommand = MyMdxCommand
        mvarDefaultMdxCommand = MdxCommand
        QueryDisplayMode = MySource.QueryDisplayMode
        QueryDashBoardPanelType = MySource.QueryDashBoardPanelType

        QueryTableResultsMode = MySource.QueryTableResultsMode
        QueryTableRowHeaderStyle = MySource.QueryTableRowHeaderStyle
        QueryTableColumnHeaderStyle = MySource.QueryTableColumnHeaderStyle
        QueryTableExtraRowHeaderStyle = MySource.QueryTableExtraRowHeaderStyle
        QueryTableExtraColumnHeaderStyle = MySource.QueryTableExtraColumnHeaderStyle
        QueryTableDataStyle = MySource.QueryTableDataStyle
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle

        QuerySumsRightStyle = MySource.QuerySumsRightStyle
        QuerySumsBottomStyle = MySource.QuerySumsBottomStyle
        QuerySumsRightBottomStyle = MySource.QuerySumsRightBottomStyle
        QueryPercentInSetRightStyle = MySource.QueryPercentInSetRightStyle
        QueryPercentInSetBottomStyle = MySource.QueryPercentInSetBottomStyle
        QueryPercentInSetRightBottomStyle = MySource.QueryPercentInSetRightBottomStyle
        QueryPercentInSeriesRightStyle = MySource.QueryPercentInSeriesRightStyle
        QueryPercentInSeriesBottomStyle = MySource.QueryPercentInSeriesBottomStyle
        QueryPercentInSeriesRightBottomStyle = MySource.QueryPercentInSeriesRightBottomStyle
        QueryMaxStyle = MySource.QueryMaxStyle
        QueryMinStyle = MySource.QueryMinStyle
        QueryAverageRightStyle = MySource.QueryAverageRightStyle
        QueryAverageBottomStyle = MySource.QueryAverageBottomStyle
        QueryAverageRightBottomStyle = MySource.QueryAverageRightBottomStyle
        QueryRankRightStyle = MySource.QueryRankRightStyle
        QueryRankBottomStyle = MySource.QueryRankBottomStyle
        QueryRankRightBottomStyle = MySource.QueryRankRightBottomStyle
        QueryDifferenceRightStyle = MySource.QueryDifferenceRightStyle
        QueryDifferenceBottomStyle = MySource.QueryDifferenceBottomStyle
        QueryDifferenceRightBottomStyle = MySource.QueryDifferenceRightBottomStyle
        QuerySubtotalStyle = MySource.QuerySubtotalStyle

        QueryTableRowHeaderLength = MySource.QueryTableRowHeaderLength
        QueryTableColumnHeaderLength = MySource.QueryTableColumnHeaderLength
        QueryTableEmptyAreaStyle = MySource.QueryTableEmptyAreaStyle
        QueryStyleType_Table = MySource.QueryStyleType_Table
        Try
            CopyMEasureStyles(MySource.QueryMeasureStyles)
        Catch ex As Exception

        End Try
        Try
            SetExtendedConfigurationForPaste(MySource)
        Catch ex As Exception

        End Try

        AkString = MySource.AkString
        Try


            QueryStyleType_Graph = MySource.QueryStyleType_Graph
            QueryGraph2DType = MySource.QueryGraph2DType
            ShowLegend = MySource.ShowLegend
            ShowLabels = MySource.ShowLabels
            ShowInverted = MySource.ShowInverted
            ShowOutline = MySource.ShowOutline
            ShowStacked = MySource.ShowStacked
            DrawGradient = MySource.DrawGradient
            DrawHatched = MySource.DrawHatched
            GridLinesAxisX = MySource.GridLinesAxisX
            GridLinesAxisY = MySource.GridLinesAxisY
            AxisXReversed = MySource.AxisXReversed
            AxisXVisible = MySource.AxisXVisible
            AxisYReversed = MySource.AxisYReversed
            AxisYVisible = MySource.AxisYVisible
            Show3D = MySource.Show3D
            Show3DDepth = MySource.Show3DDepth
            Show3DElevation = MySource.Show3DElevation
            Show3DRotation = MySource.Show3DRotation
            Show3DShading = MySource.Show3DShading
            ClusterOverlap = MySource.ClusterOverlap
            ClusterWidth = MySource.ClusterWidth
            Offset = MySource.Offset
            LastMeasure = MySource.LastMeasure
            SchemaName = MySource.SchemaName
            ShowLabelsX = MySource.ShowLabelsX
            ShowLabelsY = MySource.ShowLabelsY
        Catch ex As Exception

        End Try

        Dim sQ As String = "QueryDBPanel2"
        If Not (QueryExceptions Is Nothing) Then
            RemoveExceptions(True)
            sQ = "Obrisano"
        End If
        SetQueryExceptionsInnerXML(MySource.GetQueryExceptionsInnerXML)
        If (MyIncludeExceptions) Then
            If Not (MySource.QueryExceptions Is Nothing) AndAlso MySource.QueryExceptions.Count > 0 Then
                KopirajExceptione(MySource.QueryExceptions, sQ)
            End If
        End If
        Try
            ItemComments = MySource.ItemComments
            SetMeasuresStyleInnerXML(MySource.GetMeasuresStyleInnerXML)
            SetGraph2DStyleInnerXML(MySource.GetGraph2DStyleInnerXML)

        Catch ex As Exception

        End Try

    End Sub
#End Region
    ''' <summary>
    ''' Moves the panel and its parameters to another server, database or cube. A Find value of "*"
    ''' matches anything, and a new value of "*" leaves that part unchanged. The panel needs Server,
    ''' Database and Cube elements or nothing happens. Parameter edits happen in the XML only, and a
    ''' single save at the end covers both the parameter edits and the panel's own edits.
    ''' </summary>
    Public Overrides Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "", Optional ByRef FindServerName As String = "", Optional ByRef FindDatabaseName As String = "", Optional ByRef FindCubeName As String = "")
        If mvarItemServer Is Nothing Then Return
        If mvarItemDatabase Is Nothing Then Return
        If mvarItemCube Is Nothing Then Return
        If mvarItemQueryParameters Is Nothing Then

        End If

        Dim myFindServerName As String = FindServerName
        Dim myFindDatabaseName As String = FindDatabaseName
        Dim myFindCubeName As String = FindCubeName
        Dim changed1 As Boolean = False

        'Parameters
        Dim myParameterNode As XmlNode = ItemRoot.SelectSingleNode("QueryParameters")
        If Not myParameterNode Is Nothing Then
            Try
                Dim myNode As XmlNodeList = myParameterNode.SelectNodes("QueryParameter")

                Dim parameterNode As XmlNode
                Dim serverNode As XmlNode
                Dim databaseNode As XmlNode
                Dim cubeNode As XmlNode
                Dim mdxCommandNode As XmlNode
                Dim connectionStringNode As XmlNode

                For Each parameterNode In myNode
                    Dim changed As Boolean = False
                    ' Each parameter keeps its connection in Property elements, keyed by @name,
                    ' under QueryParameterSubstitutionMdxCommand/Properties; the current name is
                    ' in the "value" attribute.
                    serverNode = parameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Server']")
                    databaseNode = parameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Database']")
                    cubeNode = parameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Cube']")
                    If Not serverNode Is Nothing Then

                        If Not serverNode.Attributes Is Nothing Then
                            If serverNode.Attributes.Count > 0 Then
                            End If
                        End If
                    End If
                    If Not databaseNode Is Nothing Then

                        If Not databaseNode.Attributes Is Nothing Then
                            If databaseNode.Attributes.Count > 0 Then
                            End If
                        End If
                    End If
                    If Not cubeNode Is Nothing Then

                        If Not cubeNode.Attributes Is Nothing Then
                            If cubeNode.Attributes.Count > 0 Then
                            End If
                        End If
                    End If
                    'Step 1
                    Dim pass As Integer = 0
                    Dim tmpMyServerName As String = MyServerName
                    Dim tmpMyDatabaseName As String = MyDatabaseName
                    Dim tmpMyCubeName As String = MyCubeName
                    Dim okServer As Boolean = False
                    Dim okDatabase As Boolean = False
                    Dim okCube As Boolean = False
                    ' A parameter matches only when all three parts match. A missing Property node
                    ' fails its part unless the Find value is "*", and comparison ignores case by
                    ' upper-casing both sides, so "srvA" matches "SRVA".
                    If myFindServerName = "*" Then
                        tmpMyServerName = "*"
                        okServer = True
                    Else
                        If Not serverNode Is Nothing Then
                            ' A Property node without a "value" attribute throws here, and the
                            ' outer Catch then stops the loop for all remaining parameters.
                            If myFindServerName.ToUpper.Equals(serverNode.Attributes("value").Value.ToUpper) Then
                                okServer = True
                            End If
                        End If
                    End If
                    If myFindDatabaseName = "*" Then
                        tmpMyDatabaseName = "*"
                        okDatabase = True
                    Else
                        If Not databaseNode Is Nothing Then
                            If myFindDatabaseName.ToUpper.Equals(databaseNode.Attributes("value").Value.ToUpper) Then
                                okDatabase = True
                            End If
                        End If
                    End If
                    If myFindCubeName = "*" Then
                        tmpMyCubeName = "*"
                        okCube = True
                    Else
                        If Not cubeNode Is Nothing Then
                            If myFindCubeName.ToUpper.Equals(cubeNode.Attributes("value").Value.ToUpper) Then
                                okCube = True
                            End If
                        End If
                    End If
                    'Step 2
                    If okServer AndAlso okDatabase AndAlso okCube Then
                        ' Server and database values are replaced only when a non-"*" new value
                        ' and a non-empty Find value are given and the node still matches.
                        If MyServerName <> "*" Then

                            If FindServerName <> "" Then
                                If Not serverNode Is Nothing Then
                                    If myFindServerName.ToUpper.Equals(serverNode.Attributes("value").Value.ToUpper) Then
                                        serverNode.Attributes("value").Value = MyServerName
                                        changed = True
                                    End If
                                End If
                            End If
                        End If
                        If MyDatabaseName <> "*" Then
                            If FindDatabaseName <> "" Then
                                If Not databaseNode Is Nothing Then
                                    If myFindDatabaseName.ToUpper.Equals(databaseNode.Attributes("value").Value.ToUpper) Then
                                        databaseNode.Attributes("value").Value = MyDatabaseName
                                        changed = True
                                    End If
                                End If
                            End If
                        End If
                        If MyCubeName <> "*" Then
                            ' The cube is changed only when the new name differs from the Find
                            ' name, and then the parameter's own substitution MDX is rewritten to
                            ' the new cube by the MDX parser; an empty parser result keeps the old
                            ' MDX.
                            If FindCubeName <> "" AndAlso Not cubeNode Is Nothing AndAlso myFindCubeName.ToUpper.Equals(cubeNode.Attributes("value").Value.ToUpper) AndAlso Not myFindCubeName = MyCubeName Then
                                cubeNode.Attributes("value").Value = MyCubeName
                                changed = True
                                mdxCommandNode = parameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand")
                                If (Not mdxCommandNode Is Nothing) AndAlso (Not mdxCommandNode.ChildNodes Is Nothing) AndAlso mdxCommandNode.ChildNodes.Count > 0 AndAlso mdxCommandNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                                    Dim mycdata As XmlCDataSection = DirectCast(mdxCommandNode.ChildNodes.Item(0), XmlCDataSection)
                                    Dim newMdxCommand As String = mycdata.Value
                                    If Not newMdxCommand = "" Then
                                        newMdxCommand = GetChangeCubeName(newMdxCommand, MyCubeName)

                                        If Not newMdxCommand = "" Then
                                            mycdata.Value = newMdxCommand
                                        End If
                                    End If
                                End If
                            End If
                            ' This connection-string step sits inside the MyCubeName <> "*"
                            ' branch, so for every matched parameter it runs whenever a cube value
                            ' other than "*" is given, whether or not the cube actually changed.
                            connectionStringNode = parameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString")

                            If (Not connectionStringNode Is Nothing) AndAlso (Not connectionStringNode.ChildNodes Is Nothing) AndAlso connectionStringNode.ChildNodes.Count > 0 AndAlso connectionStringNode.ChildNodes.Item(0).GetType Is GetType(XmlCDataSection) Then
                                Dim mycdata As XmlCDataSection = DirectCast(connectionStringNode.ChildNodes.Item(0), XmlCDataSection)
                                Dim myConnectionString As String = mycdata.Value
                                If Not myConnectionString = "" Then
                                    If myFindServerName <> "*" Then
                                        ' The match ignores case, and the rest of the connection
                                        ' string keeps its case. It also matches prefixes. For
                                        ' example, "Data Source=srvA;Initial Catalog=Sales" with
                                        ' find "srva" and new "srvB" becomes "DATA
                                        ' SOURCE=srvB;Initial Catalog=Sales". "Data Source=srvAB"
                                        ' would become "DATA SOURCE=srvBB". The text must read
                                        ' "DATA SOURCE=", in any case, with no spaces around "=".
                                        myConnectionString = Replace(myConnectionString, "DATA SOURCE=" & myFindServerName, "DATA SOURCE=" & MyServerName, 1, -1, CompareMethod.Text)
                                    End If
                                    If Not myConnectionString = "" Then
                                        mycdata.Value = myConnectionString
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If changed Then
                        changed1 = True
                    End If

                Next
            Catch ex As Exception

            End Try
        End If

        '1
        Try
            ' The panel's own elements are compared with the cached name fields, not with the XML
            ' attributes, and are changed only when the new name is neither "*" nor "" and differs
            ' ignoring case; the cache and the attribute are updated together.
            If MyServerName <> "*" Then
                If MyServerName <> "" Then
                    If Not MyServerName.ToUpper.Equals(mvarServerName.ToUpper) Then

                        If Not mvarItemServer Is Nothing Then
                            If mvarItemServer.Attributes.Count > 0 Then
                                If mvarItemServer.Attributes(0).Name = "name" Then
                                    mvarItemServer.Attributes(0).Value = MyServerName
                                    mvarServerName = MyServerName
                                    changed1 = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If MyDatabaseName <> "*" Then
                If MyDatabaseName <> "" Then
                    If Not MyDatabaseName.ToUpper.Equals(mvarDatabaseName.ToUpper) Then
                        If Not mvarItemDatabase Is Nothing Then
                            If mvarItemDatabase.Attributes.Count > 0 Then
                                If mvarItemDatabase.Attributes(0).Name = "name" Then
                                    mvarItemDatabase.Attributes(0).Value = MyDatabaseName
                                    mvarDatabaseName = MyDatabaseName
                                    changed1 = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If
            If MyCubeName <> "*" Then
                If MyCubeName <> "" Then

                    If Not MyCubeName.ToUpper.Equals(mvarCubeName.ToUpper) Then
                        If Not mvarItemCube Is Nothing Then
                            If mvarItemCube.Attributes.Count > 0 Then
                                If mvarItemCube.Attributes(0).Name = "name" Then
                                    mvarItemCube.Attributes(0).Value = MyCubeName
                                    mvarCubeName = MyCubeName
                                    Dim sMDX As String
                                    ' The MDX is rewritten directly into the base value and the
                                    ' CDATA, bypassing the MdxCommand setter, so MDXstringOriginal
                                    ' is not touched and no dashboard save happens here. An empty
                                    ' parser result keeps the old MDX.
                                    sMDX = MdxCommand
                                    If Not sMDX = "" AndAlso Not mvarItemMdxCommandCData Is Nothing Then

                                        Dim mdxCommandParser As New QueryContext.QueryMDXParser(sMDX)
                                        sMDX = mdxCommandParser.ChangeCubeName(MyCubeName)
                                        If Not sMDX = "" Then
                                            MyBase.MdxCommand = sMDX
                                            mvarItemMdxCommandCData.Value = sMDX
                                        End If
                                    End If

                                    changed1 = True
                                End If
                            End If
                        End If
                    End If

                End If
            End If

            ' changed1 is set by the panel's own server, database and cube updates above and by
            ' any parameter edited in the loop.
            If changed1 Then
                ' Saves QueryDocument to mvarItemFile, not through QueryDashBoard.SaveDocument as
                ' the property setters do.
                QueryDocument.Save(mvarItemFile)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Returns the MDX rewritten to MyCubeName by the MDX parser, or "" for Nothing or empty input;
    ''' the caller keeps the original text whenever "" comes back.
    ''' </summary>
    Private Function GetChangeCubeName(ByVal MyMdx As String, ByVal MyCubeName As String) As String
        Dim myReturn As String = ""
        If Not MyMdx Is Nothing AndAlso Not MyMdx = "" Then
            Dim mdxCommandParser As New QueryContext.QueryMDXParser(MyMdx)
            myReturn = mdxCommandParser.ChangeCubeName(MyCubeName)
        End If
        Return myReturn
    End Function

End Class
