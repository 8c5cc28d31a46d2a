' Loads a saved query definition from its XML root element into cached node references and
' properties, writes some of those nodes back, and adds or removes query parameters and histories.
' ParseDocument drives the load in a fixed order: identity fields, the MDX command, the history
' container, the parameter XML, the flag nodes, the extended configuration, then the Overridable
' sub-parsers for table styles, graph settings, 2D graph style, query styles and additional
' settings. The register, unregister and setter members change the cached nodes and the in-memory
' collections together, then save QueryDocument to mvarItemFile. Several members are empty or
' Nothing-returning hooks for subclasses.
Imports System
Imports System.ComponentModel
Imports System.Xml

Imports Microsoft.VisualBasic
Imports VB = Microsoft.VisualBasic

Imports GarroTix.Orion.Utility
Imports GarroTix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.InteropAdomdParser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle

#Region " Graph Settings  [  "

    ''' <summary>
    ''' Writes the three style nodes and the comments node captured by ParseQueryStyles back under
    ''' rootElement. Each CreateDocElement call returns a document that replaces the working one
    ''' before the next call. The tag names match the ones ParseQueryStyles looks up, so parsing and
    ''' then building keeps each node under the same name.
    ''' </summary>
    Public Overridable Function BuildQueryStyles(ByVal document As CubePlayerXmlDocument, _
                    ByVal rootElement As XmlElement) As CubePlayerXmlDocument

        document = CreateDocElement(document, rootElement, _
                        Me.mvarItemQueryExceptionsStyle, "QueryExceptionsStyles")

        document = CreateDocElement(document, rootElement, _
                        Me.mvarItemQueryMeasuresStyle, "QueryMeasuresStyles")

        document = CreateDocElement(document, rootElement, _
                        Me.mvarItemQueryMembersStyle, "QueryMembersStyles")

        ' Unlike the three style nodes above, Comments is passed with three extra empty string
        ' arguments.
        document = CreateDocElement(document, rootElement, _
                        Me.mvarItemComments, "Comments", "", "", "")


        Return document
    End Function

    ''' <summary>
    ''' In the base class this returns the document unchanged. Subclasses override it to write their
    ''' own settings, paired with ParseAdditionalSettings for reading them.
    ''' </summary>
    Public Overridable Function BuildAdditionalSettings(ByVal document As CubePlayerXmlDocument, _
                        ByVal rootElement As XmlElement) As CubePlayerXmlDocument

        Return document
    End Function

    Protected Sub ReadElement(ByVal document As CubePlayerXmlDocument, ByVal element As XmlElement, ByVal xpath As String)

    End Sub

    Protected Overridable Sub InitDefaults()

    End Sub

    ''' <summary>
    ''' Every lookup below uses GetElementsByTagName, which searches all descendants, so the first
    ''' matching tag in document order wins even when it is nested deeper. Item(0) yields Nothing
    ''' when a tag is absent.
    ''' </summary>
    Protected Overridable Sub ParseDocument(ByVal root As XmlElement)

        With root

            ' The root's name attribute and the Server, Database and Cube tags are required here.
            ' When any of them is missing, reading Attributes or Value on Nothing throws, the
            ' parse ends, and mvarIsValidDocument is not set.
            Me.ItemName = .Attributes("name").Value
            Me.ServerName = .GetElementsByTagName("Server").Item(0).Attributes("name").Value
            ' Only datasourceinfo is treated as optional. DataSourceInfo is assigned only when the
            ' tag and its name attribute both exist; otherwise it keeps its earlier value.
            If Not .GetElementsByTagName("datasourceinfo") Is Nothing AndAlso Not .GetElementsByTagName("datasourceinfo").Item(0) Is Nothing _
                    AndAlso Not .GetElementsByTagName("datasourceinfo").Item(0).Attributes("name") Is Nothing Then

                Me.DataSourceInfo = .GetElementsByTagName("datasourceinfo").Item(0).Attributes("name").Value
            End If
            Me.DatabaseName = .GetElementsByTagName("Database").Item(0).Attributes("name").Value
            Me.CubeName = .GetElementsByTagName("Cube").Item(0).Attributes("name").Value
            ' The MDX command is read from a fixed path under the document element. The history
            ' container is captured before the parameter XML and the flags are read.
            ParseMdxCommand(root)
            ParseQueryHistories(root)

            'QueryParameters - START
            MdxParametersNode.InnerXml = .GetElementsByTagName("QueryParameters").Item(0).InnerXml

            ' From here on, each flag is kept as a reference to its XmlNode, not as a copied
            ' value. A missing tag leaves the field Nothing instead of failing the parse, so
            ' readers of these fields must allow for Nothing.
            mvarItemNonEmptyCrossJoin = .GetElementsByTagName("NonEmptyCrossjoin").Item(0)
            mvarItemDiscardEmptyRows = .GetElementsByTagName("DiscardEmptyRows").Item(0)
            mvarItemDiscardEmptyColumns = .GetElementsByTagName("DiscardEmptyColumns").Item(0)
            mvarItemAllMembers = .GetElementsByTagName("AllMembers").Item(0)
            mvarItemShortNames = .GetElementsByTagName("ShortNames").Item(0)
            mvarItemMeasurePosition = .GetElementsByTagName("MeasurePosition").Item(0)
            mvarItemAkBool = .GetElementsByTagName("AkBool").Item(0)
            mvarDoWeHaveSum = .GetElementsByTagName("DoWeHaveSum").Item(0)
            mvarDoWeHaveAverage = .GetElementsByTagName("DoWeHaveAverage").Item(0)
            ' GetElementsByTagName returns only elements, so this cast either succeeds or passes
            ' Nothing through when the tag is absent.
            mvarIsPivotTable = DirectCast(.GetElementsByTagName("IsPivotTable").Item(0), System.Xml.XmlElement)
            mvarIsMixedTable = DirectCast(.GetElementsByTagName("IsMixedTable").Item(0), System.Xml.XmlElement)
            mvarItemAkString = DirectCast(.GetElementsByTagName("AkString").Item(0), System.Xml.XmlElement)
            'table operations start
            mvarTableOperationsListPacked = .GetElementsByTagName("TableOperationsListPacked").Item(0)
            ' The table operation nodes are later read and written through
            ' itemTableOperationsListPacked and itemTableOperationsBaseMDX.
            mvarTableOperationsBaseMDX = .GetElementsByTagName("TableOperationsBaseMDX").Item(0)
            'table operations end

            'extended configuration
            Try
                ' The extended configuration is optional. With zero matches nothing is decoded,
                ' and varExtendedConfiguration keeps whatever it already held.
                Dim extconfNodes As XmlNodeList = .GetElementsByTagName("ExtendedConfiguration")
                If extconfNodes.Count > 0 Then
                    ' InnerText joins the text of all descendants of the element, and that text is
                    ' expected to be a Base64 payload.
                    Dim extConfStr As String = DirectCast(.GetElementsByTagName("ExtendedConfiguration").Item(0), System.Xml.XmlElement).InnerText
                    ' Poly.ObjectFromBase64 turns the Base64 text back into a GenericConfiguration
                    ' object.
                    varExtendedConfiguration = GarroTix.Orion.Poly.ObjectFromBase64(Of GarroTix.Orion.Configuration.GenericConfiguration)(extConfStr)
                End If
            Catch ex As Exception
                ' A decoding failure is passed to E and not rethrown, so a bad configuration does
                ' not stop the rest of the parse.
                E(ex)
            End Try
            mvarItemUseCellProperties = .GetElementsByTagName("CellProperties").Item(0)
            mvarItemAllowOnlyDistinctMembers = .GetElementsByTagName("AllowOnlyDistinctMembers").Item(0)
            mvarItemMeasureInColumn = .GetElementsByTagName("MeasureInColumn").Item(0)
            'TableDisplayMode
            mvarItemAutoExecution = .GetElementsByTagName("AutoExecution").Item(0)
            mvarItemShow2DGraph = .GetElementsByTagName("Show2DGraph").Item(0)
            mvarItemShowCurrentmemberGraph = .GetElementsByTagName("ShowCurrentmemberGraph").Item(0)
            mvarItemTableDisplayMode = .GetElementsByTagName("TableDisplayMode").Item(0)
            mvarItemTableResultsDisplay = .GetElementsByTagName("TableResultsDisplay").Item(0)

            ' These sub-parsers are Overridable and run in this order. A subclass can replace any
            ' one of them without changing the sequence.
            ParseTableStyles(root)
            ParseGraphSettings(root)

            ParseCPGraph2DSetting(root)

            ParseQueryStyles(root)
            ParseAdditionalSettings(root)

            ' This flag is reached only when every step above finished without an exception. An
            ' earlier exception leaves it at its previous value.
            Me.mvarIsValidDocument = True

        End With

    End Sub

    ''' <summary>
    ''' Builds an absolute XPath from the root's own name. For example, a root named Query gives
    ''' "/Query/QueryCommand". This matches only a QueryCommand that is a direct child of the
    ''' document element, so root must be that element. If nothing matches, Item(0) is Nothing and
    ''' reading InnerText throws.
    ''' </summary>
    Protected Overridable Sub ParseMdxCommand(ByVal root As XmlElement)

        With root
            Dim nodeName As String = .Name
            Me.MdxCommand = .SelectNodes("/" & nodeName & "/" & "QueryCommand").Item(0).InnerText
        End With

    End Sub

    ''' <summary>
    ''' Keeps a reference to the container of history entries. UnRegisterHistory and
    ''' UnRegisterHistories later remove child nodes from this same node.
    ''' </summary>
    Protected Overridable Sub ParseQueryHistories(ByVal rootElement As XmlElement)

        mvarItemQueryInternalQueries = rootElement.GetElementsByTagName("QueryInternalQueries").Item(0)

    End Sub

    ''' <summary>
    ''' Captures each table style node by reference; a missing tag leaves its field Nothing. The
    ''' same descendant-wide lookup applies, so a tag repeated deeper in the tree is found at its
    ''' first occurrence.
    ''' </summary>
    Protected Overridable Sub ParseTableStyles(ByVal rootElement As XmlElement)

        mvarItemQueryTableRowHeaderStyle = rootElement.GetElementsByTagName("TableRowHeaderStyle").Item(0)
        mvarItemQueryTableColumnHeaderStyle = rootElement.GetElementsByTagName("TableColumnHeaderStyle").Item(0)
        mvarItemQueryTableExtraRowHeaderStyle = rootElement.GetElementsByTagName("TableExtraRowHeaderStyle").Item(0)
        mvarItemQueryTableExtraColumnHeaderStyle = rootElement.GetElementsByTagName("TableExtraColumnHeaderStyle").Item(0)
        ' The data style and empty area styles are stored under the tags DataStyle and EmptyArea,
        ' not under names with a Table prefix.
        mvarItemQueryTableDataStyle = rootElement.GetElementsByTagName("DataStyle").Item(0)
        mvarItemQueryTableEmptyAreaStyle = rootElement.GetElementsByTagName("EmptyArea").Item(0)

        'Additional MinGraph Calculations
        mvarItemQuerySumsRightStyle = rootElement.GetElementsByTagName("QuerySumsRightStyle").Item(0)
        ' Each calculated row or column style comes as a Right, Bottom and RightBottom triple, and
        ' each part has its own tag.
        mvarItemQuerySumsBottomStyle = rootElement.GetElementsByTagName("QuerySumsBottomStyle").Item(0)
        mvarItemQuerySumsRightBottomStyle = rootElement.GetElementsByTagName("QuerySumsRightBottomStyle").Item(0)

        mvarItemQueryPercentInSetRightStyle = rootElement.GetElementsByTagName("QueryPercentInSetRightStyle").Item(0)
        mvarItemQueryPercentInSetBottomStyle = rootElement.GetElementsByTagName("QueryPercentInSetBottomStyle").Item(0)
        mvarItemQueryPercentInSetRightBottomStyle = rootElement.GetElementsByTagName("QueryPercentInSetRightBottomStyle").Item(0)

        mvarItemQueryPercentInSeriesRightStyle = rootElement.GetElementsByTagName("QueryPercentInSeriesRightStyle").Item(0)
        mvarItemQueryPercentInSeriesBottomStyle = rootElement.GetElementsByTagName("QueryPercentInSeriesBottomStyle").Item(0)
        mvarItemQueryPercentInSeriesRightBottomStyle = rootElement.GetElementsByTagName("QueryPercentInSeriesRightBottomStyle").Item(0)

        mvarItemQueryMaxStyle = rootElement.GetElementsByTagName("QueryMaxStyle").Item(0)
        mvarItemQueryMinStyle = rootElement.GetElementsByTagName("QueryMinStyle").Item(0)

        mvarItemQueryAverageRightStyle = rootElement.GetElementsByTagName("QueryAverageRightStyle").Item(0)
        mvarItemQueryAverageBottomStyle = rootElement.GetElementsByTagName("QueryAverageBottomStyle").Item(0)
        mvarItemQueryAverageRightBottomStyle = rootElement.GetElementsByTagName("QueryAverageRightBottomStyle").Item(0)

        mvarItemQueryRankRightStyle = rootElement.GetElementsByTagName("QueryRankRightStyle").Item(0)
        mvarItemQueryRankBottomStyle = rootElement.GetElementsByTagName("QueryRankBottomStyle").Item(0)
        mvarItemQueryRankRightBottomStyle = rootElement.GetElementsByTagName("QueryRankRightBottomStyle").Item(0)

        mvarItemQueryDifferenceRightStyle = rootElement.GetElementsByTagName("QueryDifferenceRightStyle").Item(0)
        mvarItemQueryDifferenceBottomStyle = rootElement.GetElementsByTagName("QueryDifferenceBottomStyle").Item(0)
        mvarItemQueryDifferenceRightBottomStyle = rootElement.GetElementsByTagName("QueryDifferenceRightBottomStyle").Item(0)

        'extra styles
        mvarItemQuerySubtotalStyle = rootElement.GetElementsByTagName("QuerySubtotalStyle").Item(0)

        'Table Header Length
        mvarItemQueryTableRowHeaderLength = DirectCast(rootElement.GetElementsByTagName("TableRowHeaderLength").Item(0), System.Xml.XmlElement)
        ' The header length nodes and the table style type node are cast to XmlElement, so callers
        ' can use element members such as attributes on them.
        mvarItemQueryTableColumnHeaderLength = DirectCast(rootElement.GetElementsByTagName("TableColumnHeaderLength").Item(0), System.Xml.XmlElement)


        mvarItemQueryStyleType_Table = DirectCast(rootElement.GetElementsByTagName("TableStyleType").Item(0), System.Xml.XmlElement)

    End Sub

    ''' <summary>
    ''' Captures the graph option nodes by reference in the same way as the table styles. None of
    ''' them is required, and an absent tag leaves its field Nothing.
    ''' </summary>
    Protected Overridable Sub ParseGraphSettings(ByVal rootElement As XmlElement)

        'Sets the Graph Settings
        mvarItemGraphType = rootElement.GetElementsByTagName("GraphType").Item(0)
        mvarShowLegend = rootElement.GetElementsByTagName("GraphShowLegend").Item(0)
        mvarShowLabels = rootElement.GetElementsByTagName("GraphShowLabels").Item(0)
        mvarShowLabelsX = rootElement.GetElementsByTagName("GraphShowLabelsX").Item(0)
        mvarShowLabelsY = rootElement.GetElementsByTagName("GraphShowLabelsY").Item(0)

        mvarShowInverted = rootElement.GetElementsByTagName("GraphShowInverted").Item(0)
        mvarShowOutline = rootElement.GetElementsByTagName("GraphShowOutline").Item(0)
        mvarShowStacked = rootElement.GetElementsByTagName("GraphShowStacked").Item(0)
        mvarDrawGradient = rootElement.GetElementsByTagName("GraphDrawGradient").Item(0)
        mvarDrawHatched = rootElement.GetElementsByTagName("GraphDrawHatched").Item(0)

        mvarGridLinesAxisX = rootElement.GetElementsByTagName("GraphGridLinesAxisX").Item(0)
        mvarGridLinesAxisY = rootElement.GetElementsByTagName("GraphGridLinesAxisY").Item(0)

        mvarAxisXReversed = rootElement.GetElementsByTagName("GraphAxisXReversed").Item(0)
        mvarAxisXVisible = rootElement.GetElementsByTagName("GraphAxisXVisible").Item(0)
        mvarAxisYReversed = rootElement.GetElementsByTagName("GraphAxisYReversed").Item(0)
        mvarAxisYVisible = rootElement.GetElementsByTagName("GraphAxisYVisible").Item(0)

        mvarShow3D = rootElement.GetElementsByTagName("GraphShow3D").Item(0)
        mvarShow3DDepth = rootElement.GetElementsByTagName("GraphShow3DDepth").Item(0)
        mvarShow3DDepth = rootElement.GetElementsByTagName("GraphShow3DDepth").Item(0)
        mvarShow3DRotation = rootElement.GetElementsByTagName("GraphShow3DRotation").Item(0)
        mvarShow3DShading = rootElement.GetElementsByTagName("GraphShow3DShading").Item(0)

        mvarClusterOverlap = rootElement.GetElementsByTagName("GraphClusterOverlap").Item(0)
        mvarClusterWidth = rootElement.GetElementsByTagName("GraphClusterWidth").Item(0)
        mvarOffset = rootElement.GetElementsByTagName("GraphOffset").Item(0)

        'PanelDirection
        mvarItemPanelDirection = DirectCast(rootElement.GetElementsByTagName("PanelDirection").Item(0), System.Xml.XmlElement)
        'PanelLag
        mvarItemPanelLag = rootElement.GetElementsByTagName("PanelLag").Item(0)
        'LastMeasure
        mvarLastMeasure = DirectCast(rootElement.GetElementsByTagName("GraphLastMeasure").Item(0), System.Xml.XmlElement)
        'SchemaName
        mvarSchemaName = DirectCast(rootElement.GetElementsByTagName("GraphSchemaName").Item(0), System.Xml.XmlElement)

    End Sub

    ''' <summary>
    ''' The 2D graph setting is optional. Only when its tag exists is its inner XML passed to
    ''' SetGraph2DStyleInnerXML. When it is absent, the current 2D style is left as it was.
    ''' </summary>
    Protected Overridable Sub ParseCPGraph2DSetting(ByVal rootElement As XmlElement)

        'CPGraph2D Style code behind
        Dim cpgraph2DSettingNode As XmlElement = DirectCast(rootElement.GetElementsByTagName("CPGraph2DSetting").Item(0), System.Xml.XmlElement)
        If Not cpgraph2DSettingNode Is Nothing Then
            SetGraph2DStyleInnerXML(cpgraph2DSettingNode.InnerXml)
        End If

    End Sub

    ''' <summary>
    ''' This is the reading side of BuildQueryStyles and uses the same four tag names.
    ''' GetQueryExceptionsInnerXML and SetQueryExceptionsInnerXML work on the exceptions node
    ''' captured here.
    ''' </summary>
    Protected Overridable Sub ParseQueryStyles(ByVal rootElement As XmlElement)

        mvarItemQueryExceptionsStyle = rootElement.GetElementsByTagName("QueryExceptionsStyles").Item(0)
        mvarItemQueryMeasuresStyle = rootElement.GetElementsByTagName("QueryMeasuresStyles").Item(0)
        mvarItemQueryMembersStyle = rootElement.GetElementsByTagName("QueryMembersStyles").Item(0)
        mvarItemComments = rootElement.GetElementsByTagName("Comments").Item(0)

    End Sub


    ''' <summary>
    ''' Empty in the base class. It is the last step of ParseDocument, so an override can rely on
    ''' everything before it having been parsed.
    ''' </summary>
    Protected Overridable Sub ParseAdditionalSettings(ByVal rootElement As XmlElement)

    End Sub

#End Region  ' Graph Settings  ]  [  ]  [  ]

#Region "Virtual Functions"

    ''' <summary>
    ''' set the name of the xml root node according to the solution
    ''' </summary>
    Public Overridable Sub CreateXMLRootNode()

    End Sub

    ''' <summary>
    ''' clones the object
    ''' </summary>
    Public Overridable Function Clone() As QueryBase

        ' The base class returns Nothing, so callers must handle Nothing unless a subclass
        ' overrides this.
        Return Nothing

    End Function

#End Region

#Region " Query Parameters Methods "


    ''' <summary>
    ''' Registers a parameter to the query
    ''' If a parameter with the same name exists it will create a new one
    ''' with the same name and a number at the end ex. parameter1
    ''' </summary>
    ''' <param name="MyParameter">Parameter Object to register</param>
    ''' <returns>Parameter Object</returns>
    Public Overridable Function RegisterQueryParameter(ByRef MyParameter As QueryParameter) As QueryParameter

        ' Starts from the requested name. The loop below makes it unique among registered
        ' parameters, comparing names without regard to case.
        Dim mvarMdxParameterName As String = ""
        mvarMdxParameterName = MyParameter.MdxParameterName

        Try

            'Search Parameter existence
            If Not QueryParameters Is Nothing AndAlso QueryParameters.Count > 0 Then
                Dim found As Boolean, i As Integer, k As Integer
                i = 1
                ' Each pass scans the whole list for the current candidate name. Finding it
                ' appends the pass number; not finding it ends the loop. After 10000 passes the
                ' last candidate is used as it stands.
                Do
                    found = False
                    For k = 0 To mvarQueryParameters.Count - 1
                        If mvarQueryParameters.Item(k).MdxParameterName.ToUpper.Equals( _
                                mvarMdxParameterName.ToUpper) Then
                            found = True
                        End If
                        If found = True Then Exit For
                    Next k
                    ' The suffix is appended to the name built so far, not to the original. For
                    ' example, Param clashes and becomes Param1; if Param1 also clashes it becomes
                    ' Param12 on pass 2, not Param2.
                    If found = True Then mvarMdxParameterName &= i.ToString
                    If found = False Then Exit Do
                    i = i + 1
                Loop Until i > 10000
            End If

            Dim dssParam As QueryParameter
            dssParam = Nothing

            ' The parameter is cloned with this query as owner and with the resolved name. The
            ' caller's own object is not the one registered.
            dssParam = MyParameter.Clone(Me, mvarMdxParameterName)

            'reports the object as added
            If dssParam Is Nothing Then Return Nothing

            ' The clone builds its XML node first. It is saved and added only when that node
            ' reports IsValidDocument; otherwise control falls through and Nothing is returned.
            dssParam.CreateXMLNode()

            ' The parameter is saved and added to the collection only when its node is valid.
            ' Otherwise the method returns Nothing. An exception is passed to E and the method
            ' returns Nothing.
            If (dssParam.IsValidDocument) Then

                dssParam.SaveDocument()

                'Adding it first to the collection to be quicker finded by other functions
                If (Me.QueryParameters.Count <= 0) Then Me.QueryParameters.Add(dssParam)
                ' When the collection was empty, the line above has already added the clone, so
                ' this name lookup finds it and does not add it twice. Otherwise the clone is
                ' added only when looking up its name gives Nothing.
                If (Me.QueryParameters.Item(dssParam.MdxParameterName) Is Nothing) Then Me.QueryParameters.Add(dssParam)

                Return (dssParam)

            End If

        Catch ex As Exception
            ' Exceptions go to E and are not rethrown. The method then returns Nothing, just as it
            ' does for an invalid node.
            E(ex)
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' Unregisters a parameter from the query
    ''' </summary>
    ''' <param name="MyQueryParameter">QueryParameter object</param>
    ''' <param name="MyErrorInfo">out, and ErrorInfo class</param>
    ''' <returns>Boolean [true if unregistration has succeeded]</returns>
    Public Overridable Function UnRegisterQueryParameter(ByVal MyQueryParameter As QueryParameter, _
                                 ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        ' Returns False without touching anything when the XML container, its children, the
        ' argument or the collection is missing or empty.
        If mvarItemQueryParameters Is Nothing Then Return False
        If mvarItemQueryParameters.ChildNodes Is Nothing Then Return False
        If mvarItemQueryParameters.ChildNodes.Count <= 0 Then Return False

        If MyQueryParameter Is Nothing Then Return False
        If mvarQueryParameters Is Nothing Then Return False
        If mvarQueryParameters.Count <= 0 Then Return False

        Dim ParameterIsFound As Boolean = False
        Dim Parameter As QueryParameter = Nothing

        ' Names are matched with plain string equality, so case matters here, unlike the
        ' case-insensitive check in RegisterQueryParameter. The first match is used.
        For Each Parameter In mvarQueryParameters
            If Parameter.MdxParameterName = MyQueryParameter.MdxParameterName Then
                ParameterIsFound = True
                Exit For
            End If
        Next Parameter

        Try

            If ParameterIsFound = True Then

                ' Removes the parameter's XML element when it has one, then the collection entry,
                ' then saves the whole document. If saving throws, both removals have already
                ' happened in memory and the method returns False.
                If Not Parameter.QueryParameterElement Is Nothing Then _
                    mvarItemQueryParameters.RemoveChild(Parameter.QueryParameterElement)
                mvarQueryParameters.Remove(Parameter)

                QueryDocument.Save(Me.mvarItemFile)
                Return True

            End If

        Catch ex As Exception
            E(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Unregisters all parameters of the query
    ''' </summary>
    ''' <param name="MyErrorInfo">out , an ErrorInfo class</param>
    ''' <returns>Boolean [true if unregistration has succeeded]</returns>
    Public Overridable Function UnRegisterQueryParameters(ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean


        ' Same guards as the single-parameter version. If either the XML or the collection is
        ' empty, nothing is cleared, even if the other still has entries.
        If Me.mvarItemQueryParameters Is Nothing Then Return False
        If Me.mvarItemQueryParameters.ChildNodes Is Nothing Then Return False
        If Me.mvarItemQueryParameters.ChildNodes.Count <= 0 Then Return False

        If mvarQueryParameters Is Nothing Then Return False
        If mvarQueryParameters.Count <= 0 Then Return False

        Try

            ' XmlElement.RemoveAll drops the container's attributes as well as its child nodes.
            mvarItemQueryParameters.RemoveAll()
            mvarQueryParameters.Clear()

            QueryDocument.Save(Me.mvarItemFile)
            Return True

        Catch ex As Exception
            E(ex)
        End Try

        Return False

    End Function

#End Region

#Region " History Methods "

    ''' <summary>
    ''' Finds the history by ItemName using case-sensitive Equals. It removes that history's root
    ''' node from the history container and its entry from mvarHistories, then saves. It returns
    ''' True only when a match was found and saved.
    ''' </summary>
    Public Overridable Function UnRegisterHistory(ByVal MyQueryInternalDesigner As QueryHistory, _
     ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        If Me.mvarItemQueryInternalQueries Is Nothing Then Return False
        If Me.mvarItemQueryInternalQueries.ChildNodes Is Nothing Then Return False
        If Me.mvarItemQueryInternalQueries.ChildNodes.Count <= 0 Then Return False

        If MyQueryInternalDesigner Is Nothing Then Return False
        If mvarHistories Is Nothing Then Return False
        If mvarHistories.Count <= 0 Then Return False

        Dim HistoryIsFound As Boolean = False
        Dim History As QueryHistory = Nothing

        For Each History In mvarHistories
            If History.ItemName.Equals(MyQueryInternalDesigner.ItemName) Then
                HistoryIsFound = True
                Exit For
            End If
        Next History

        Try

            If HistoryIsFound = True Then

                ' A history with no ItemRoot is still removed from the collection, and the
                ' document is still saved.
                If Not History.ItemRoot Is Nothing Then mvarItemQueryInternalQueries.RemoveChild(History.ItemRoot)
                mvarHistories.Remove(History)

                QueryDocument.Save(Me.mvarItemFile)
                Return True

            End If

        Catch ex As Exception
            E(ex)
        End Try

        Return False

    End Function

    ''' <summary>
    ''' Clears every history from both the XML container and the collection, then saves. Any empty
    ''' or missing side makes it return False without changes.
    ''' </summary>
    Public Overridable Function UnRegisterHistories(ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As Boolean

        If mvarItemQueryInternalQueries Is Nothing Then Return False
        If mvarItemQueryInternalQueries.ChildNodes Is Nothing Then Return False
        If mvarItemQueryInternalQueries.ChildNodes.Count <= 0 Then Return False

        If mvarHistories Is Nothing Then Return False
        If mvarHistories.Count <= 0 Then Return False

        Try

            Dim i As Integer
            ' Removes children from the last index down, because ChildNodes is live. Going forward
            ' would shift later nodes into removed slots, so every other node would be skipped.
            For i = mvarItemQueryInternalQueries.ChildNodes.Count - 1 To 0 Step -1
                mvarItemQueryInternalQueries.RemoveChild(mvarItemQueryInternalQueries.ChildNodes.Item(i))
            Next i
            ' The collection is also emptied from the end, so each Item(i) still exists when it is
            ' removed.
            For i = mvarHistories.Count - 1 To 0 Step -1
                mvarHistories.Remove(mvarHistories.Item(i))
            Next i

            QueryDocument.Save(Me.mvarItemFile)
            Return True

        Catch ex As Exception
            E(ex)
        End Try

        Return False

    End Function

#End Region

    ''' <summary>
    ''' Returns an empty string when no exceptions style node was parsed, so callers never receive
    ''' Nothing.
    ''' </summary>
    Public Overridable Function GetQueryExceptionsInnerXML() As String

        Dim mvarStyleInnerXML As String = ""

        If mvarItemQueryExceptionsStyle Is Nothing Then Return mvarStyleInnerXML
        Return mvarItemQueryExceptionsStyle.InnerXml

    End Function

    ''' <summary>
    ''' Returns False when the input or the node is missing. Otherwise it replaces the node's
    ''' content and saves right away.
    ''' </summary>
    Public Overridable Function SetQueryExceptionsInnerXML(ByVal MyInnerXML As String) As Boolean

        If MyInnerXML Is Nothing Then Return False
        If mvarItemQueryExceptionsStyle Is Nothing Then Return False
        ' RemoveAll also removes the node's attributes, not only its children. Setting InnerXml
        ' then replaces the children, and malformed XML in MyInnerXML throws XmlException out of
        ' this method.
        If Not mvarItemQueryExceptionsStyle.ChildNodes Is Nothing Then _
           If mvarItemQueryExceptionsStyle.ChildNodes.Count > 0 Then mvarItemQueryExceptionsStyle.RemoveAll()

        mvarItemQueryExceptionsStyle.InnerXml = MyInnerXML
        ' Each successful call writes the whole query document to mvarItemFile.
        QueryDocument.Save(Me.mvarItemFile)
        Return True

    End Function

#Region " Properties  [  "

    ''' <summary>
    ''' Retrieves the last error info occured in the Query class
    ''' </summary>
    Public ReadOnly Property LastErrorInfo() As VirtualErrorInfoBase
        Get
            Return mvarLastErrorInfo
        End Get
    End Property

    ''' <summary>
    ''' The getter returns the value only when the first attribute is named value and is not blank.
    ''' For example, an element with attributes other then value returns an empty string, even
    ''' though a value is present.
    ''' </summary>
    Public Property ItemAkString() As String
        Get
            If mvarItemAkString Is Nothing Then Return ""
            If mvarItemAkString.Attributes.Count <= 0 Then Return ""
            If Not mvarItemAkString.Attributes(0).Name = "value" Then Return ""
            If mvarItemAkString.Attributes(0).Value Is Nothing Then Return ""
            If mvarItemAkString.Attributes(0).Value.Trim = "" Then Return ""
            Return mvarItemAkString.Attributes(0).Value

        End Get
        Set(ByVal Value As String)
            ' The node must have been parsed, because SetAttribute on Nothing throws. Each
            ' assignment saves the whole document.
            mvarItemAkString.SetAttribute("value", Value)
            QueryDocument.Save(Me.mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Follows the same first-attribute-named-value rule and save-on-set behaviour as ItemAkString.
    ''' </summary>
    Public Property itemTableOperationsListPacked() As String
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
            QueryDocument.Save(Me.mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Same pattern again, backed by the TableOperationsBaseMDX node captured in ParseDocument.
    ''' </summary>
    Public Property itemTableOperationsBaseMDX() As String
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
            QueryDocument.Save(Me.mvarItemFile)
        End Set
    End Property

    Public Overridable Property ServerName() As String
        Get
            Return Me.mvarServerName
        End Get
        Set(ByVal Value As String)
            Me.mvarServerName = Value
        End Set
    End Property

    ''' <summary>
    ''' A Nothing or empty stored value comes back as an empty string, so callers never receive
    ''' Nothing.
    ''' </summary>
    Public Overridable Property DataSourceInfo() As String
        Get
            If String.IsNullOrEmpty(Me.mvarDataSourceInfo) Then Return ""
            Return Me.mvarDataSourceInfo
        End Get
        Set(ByVal Value As String)
            Me.mvarDataSourceInfo = Value
        End Set
    End Property

    Public Overridable Property DatabaseName() As String
        Get
            Return Me.mvarDatabaseName
        End Get
        Set(ByVal Value As String)
            Me.mvarDatabaseName = Value
        End Set
    End Property

#End Region  ' Properties  ]  [  ]  [  ]

#Region " TableView Methods "
    ''' <summary>
    ''' Empty in the base class. The ByRef optional arguments let an override write its results back
    ''' to the caller.
    ''' </summary>
    Public Overridable Sub ChangeConnection(Optional ByRef MyServerName As String = "", _
                                            Optional ByRef MyDatabaseName As String = "", _
                                            Optional ByRef MyCubeName As String = "", _
                                            Optional ByRef FindServerName As String = "", _
                                            Optional ByRef FindDatabaseName As String = "", _
                                            Optional ByRef FindCubeName As String = "")
    End Sub

#End Region

End Class
