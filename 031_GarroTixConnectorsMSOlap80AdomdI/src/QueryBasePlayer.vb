' Turns a query's connection details, MDX text, parameters, histories, table styles and graph
' settings into a CubePlayerXmlDocument, and saves it to or loads it from an XML file.
' BuildXmlDocument is the entry point: it picks the target document and root element, stamps the
' name and description, then calls BuildQueryData, BuildTableStyles, BuildGraphSettings,
' BuildQueryStyles, BuildCPGraph2DSetting and BuildAdditionalSettings in that fixed order, each
' taking and returning the document. Most settings go through CreateDocElement, which finds or
' creates a named element under the root and binds it to a ByRef XmlElement field, so each field
' and its element stay linked across later builds. Save builds and then writes the document as
' UTF-16 text, while Load only refills the cached query document from a file. mvarIsValidDocument
' reads False while a build is in progress.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryDrillthrough
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryParameters

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Events
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryLayout.LayoutBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryRichLayout.RichLayoutBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.DataExchange.FullText
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Results.LayoutBase

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Results.MultipleResult
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.MeasureBar

Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Definitions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Results
Imports GarroTix.Orion.Core

Imports GarroTix.MiniGraph.MiniGraph
Imports GarroTix.Connectors.MSOlap80.AdomdParser.MdxManagerBase

Imports System.IO
Imports System.Xml
Imports GarroTix.Common.ErrorInfo


Imports CPLocalization

#End Region

#Region " Namespace: GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions "

#Region " Public classes"


#Region " Class: QueryBase "
Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle

    ''' <summary>
    ''' Saves with parameters and histories to one fixed file path, but only when that path's folder
    ''' already exists; otherwise it returns without writing anything.
    ''' </summary>
    Public Overridable Sub TestSave()
        Dim path As String = "C:\Documents and Settings\jdoe\Desktop\testxml\querybase.xml"
        Dim exist As Boolean = Directory.Exists("C:\Documents and Settings\jdoe\Desktop\testxml\")
        If exist = True Then
            Save(path, True, True)
        End If
    End Sub

    ''' <summary>
    ''' Passes Nothing for root and document, so BuildXmlDocument writes into this object's own
    ''' QueryDocument and its DocumentElement. That document is therefore changed in memory before
    ''' it is written, even when writing the file later fails.
    ''' </summary>
    Public Overridable Sub Save(ByVal path As String, _
                               Optional ByVal saveParameters As Boolean = True, _
                               Optional ByVal saveHistories As Boolean = True)
        Dim xmlDocument As CubePlayerXmlDocument = BuildXmlDocument(Nothing, Nothing, saveParameters, saveHistories)
        ' XmlTextWriter with Encoding.Unicode writes UTF-16 and creates or overwrites the file at
        ' path. An exception from BuildXmlDocument happens before this line, so in that case no
        ' file is created or truncated.
        Dim xmlWriter As New XmlTextWriter(path, System.Text.Encoding.Unicode)
        Try
            xmlDocument.Save(xmlWriter)
        Finally
            xmlWriter.Close()
        End Try
    End Sub

    ''' <summary>
    ''' A path that does not exist returns at once and leaves the current document untouched, so
    ''' callers get no signal that nothing was loaded.
    ''' </summary>
    Public Overridable Sub Load(ByVal path As String)
        If Not IO.File.Exists(path) Then
            Return
        End If

        ' Every exception from opening or parsing the file is caught and discarded. A caller
        ' cannot tell a failed load from a successful one.
        Try
            ' The stream is opened read-only and disposed at End Using, so an unreadable or locked
            ' file fails here before the document is touched. The document itself is then loaded
            ' from path, not from this stream.
            Using stream As New IO.FileStream(path, FileMode.Open, FileAccess.Read)
                ' The document is created on first use, so Load also works on an object that has
                ' never built or loaded a document.
                If (mvarQueryDocument Is Nothing) Then
                    mvarQueryDocument = New CubePlayerXmlDocument
                End If
                mvarQueryDocument.Load(path)
            End Using

        Catch ex As Exception

        End Try

    End Sub

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Protected Function CreateDocElement(ByVal document As CubePlayerXmlDocument, _
                    ByVal rootElement As XmlElement, _
                    ByRef memberVar As XmlElement, _
                    ByVal elementName As String, _
                    Optional ByVal defaultValue As String = "", _
                    Optional ByVal attributeName As String = Nothing, _
                    Optional ByVal cdata As String = Nothing) As CubePlayerXmlDocument
        ' Finds or creates the element named elementName under rootElement and keeps memberVar
        ' bound to it. A new element with an unbound field gets its default as CDATA or as an
        ' attribute. A bound field whose serialized XML differs from the element copies its inner
        ' XML and attributes into it. An element that already exists while the field is unbound is
        ' adopted unchanged, so values already in a loaded document win over the defaults. Always
        ' returns the same document it was given.
        Try
            Dim item As XmlElement = Nothing
            Dim isNew As Boolean = False
            ' GetElementsByTagName searches every descendant of rootElement, not only its direct
            ' children. A nested element with the same name would therefore be found and reused.
            ' Item(0) gives Nothing when the list is empty.
            item = rootElement.GetElementsByTagName(elementName).Item(0)
            If (item Is Nothing) Then
                ' The new element is appended as the last child of the root. Element order in a
                ' fresh file therefore follows the order in which the Build methods make their
                ' first calls.
                item = document.CreateElement(elementName)
                rootElement.AppendChild(item)
                isNew = True
            End If

            ' memberVar is Nothing only until the first call binds it (see the end of this
            ' method), so this default branch runs at most once per member, and only for a
            ' newly created element.
            If (memberVar Is Nothing AndAlso isNew) Then

                ' The test is IsNot Nothing, so an empty cdata string still appends an empty CDATA
                ' section. This happens for the table styles when no client default style exists.
                If (cdata IsNot Nothing) Then
                    Dim cdts As XmlCDataSection = Nothing
                    cdts = document.CreateCDataSection(cdata)
                    item.AppendChild(cdts)


                Else
                    ' The attribute name falls back to "value" when attributeName is Nothing or
                    ' "". This is why the table-style calls can pass "" for it.
                    Dim attrName As String = "value"
                    If (Not String.IsNullOrEmpty(attributeName)) Then
                        attrName = attributeName
                    End If

                    ' An empty defaultValue writes no attribute at all, leaving an empty element.
                    ' The graph and flag defaults are all non-empty strings such as "true", "10"
                    ' or "0".
                    If (Not String.IsNullOrEmpty(defaultValue)) Then
                        item.SetAttribute(attrName, defaultValue)
                    End If
                End If
            ElseIf (memberVar IsNot Nothing) Then
                ' Comparing OuterXml means nothing is written when the field already is this
                ' element, which is the usual rebuild into the same document. When a build targets
                ' another document passed through doc, the field still holds the old element, the
                ' strings differ, and its content and attributes are copied into the new one.
                If memberVar.OuterXml <> item.OuterXml Then
                    item.InnerXml = memberVar.InnerXml

                    ' Attributes are added or overwritten but never removed. An attribute present
                    ' on item but absent from memberVar survives the copy.
                    For Each att As XmlAttribute In memberVar.Attributes
                        item.SetAttribute(att.Name, att.Value)
                    Next
                End If
            End If

            ' After this line the field points at the element inside this document, so later
            ' builds into the same document find both equal and leave the element as it is.
            memberVar = item

        Catch ex As Exception
        End Try
        ' Any exception inside the Try is swallowed and the document is still returned. Because
        ' the binding is the last statement in the Try, a failure leaves memberVar as it was
        ' before the call.
        Return document
    End Function


    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Protected Function CreateDocElementOld(ByVal document As CubePlayerXmlDocument, _
                        ByVal rootElement As XmlElement, _
                        ByRef memberVar As XmlElement, _
                        ByVal elementName As String, _
                        ByVal elementValue As String, _
                        Optional ByVal attributeName As String = Nothing, _
                        Optional ByVal cdata As String = Nothing) As CubePlayerXmlDocument
        ' Unlike CreateDocElement, this version has no Try, so exceptions reach the caller. It
        ' only rebinds memberVar when that field was Nothing. An existing element with a bound
        ' field gets that field's content copied in while the field keeps pointing at its own
        ' element. An existing element with an unbound field is bound without writing any value.
        Dim item As XmlElement = Nothing
        Dim attrib As XmlAttribute
        Dim cdts As XmlCDataSection = Nothing

        ' Uses the same descendant search as CreateDocElement, so the first matching element at
        ' any depth is treated as existing.
        item = rootElement.GetElementsByTagName(elementName).Item(0)
        If (item IsNot Nothing) Then
            ' Node already exists
            If (memberVar IsNot Nothing) Then
                ' Matching serialized XML returns without changes. Otherwise inner XML is replaced
                ' and attributes are added or overwritten, but never removed.
                If (item.OuterXml <> memberVar.OuterXml) Then
                    item.InnerXml = memberVar.InnerXml
                    For Each att As XmlAttribute In memberVar.Attributes
                        item.SetAttribute(att.Name, att.Value)
                    Next
                    Return document
                Else
                    Return document
                End If
            Else
                memberVar = item
                Return document
            End If
        End If

        ' We have to create the node and append it to the root element
        item = document.CreateElement(elementName)
        cdts = Nothing
        ' For a new element and a bound field, the field's content is copied while the field stays
        ' bound to its original element, so the two elements are not linked afterwards.
        If (memberVar IsNot Nothing) Then
            item.InnerXml = memberVar.InnerXml
            For Each attrib In memberVar.Attributes
                item.SetAttribute(attrib.Name, attrib.Value)
            Next
        Else
            If (cdata Is Nothing) Then
                ' Only Nothing suppresses the value, so an empty elementValue is still written as
                ' an attribute with an empty string. CreateDocElement skips empty defaults
                ' instead.
                If (elementValue IsNot Nothing) Then
                    If (attributeName Is Nothing) Then
                        item.SetAttribute("value", elementValue)
                    Else
                        item.SetAttribute(attributeName, elementValue)
                    End If
                End If
            Else
                ' When cdata is given, elementValue and attributeName are ignored and the text is
                ' stored as a CDATA child.
                cdts = document.CreateCDataSection(cdata)
                item.AppendChild(cdts)
            End If

            memberVar = item
        End If

        ' The element is appended only after it is filled, and only on the creation path. Existing
        ' elements are updated where they already sit.
        rootElement.AppendChild(item)

        Return document
    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Function BuildXmlDocument(Optional ByVal root As XmlElement = Nothing, _
                                     Optional ByVal doc As CubePlayerXmlDocument = Nothing, _
                                     Optional ByVal withParameters As Boolean = True, _
                                     Optional ByVal withHistories As Boolean = True) As CubePlayerXmlDocument

        Dim HasDefaultStyles As Boolean = False
        Dim message As String = ""
        If Not Me.Client Is Nothing Then
            If Not Me.Client.DefaultTableStyle Is Nothing Then
                HasDefaultStyles = True
            End If

        End If

        Dim document As CubePlayerXmlDocument
        ' Without doc the object's own QueryDocument is used, which is why Save changes that
        ' cached document in place.
        If doc Is Nothing Then
            document = Me.QueryDocument
        Else
            document = doc
        End If

        Dim rootElement As XmlElement
        ' Without root, the document's top-level element receives every setting. A caller may pass
        ' another element to nest the settings somewhere else.
        If (root Is Nothing) Then
            rootElement = document.DocumentElement
        Else
            rootElement = root
        End If

        ' The flag stays False if any builder below throws, because the exception propagates and
        ' the line that sets it True is never reached.
        mvarIsValidDocument = False


        ' The name and description attributes are overwritten on every build, so they always match
        ' the current ItemName and ItemDescription.
        rootElement.SetAttribute("name", Me.ItemName)
        rootElement.SetAttribute("description", Me.ItemDescription)

        ' Build query data node inside Query node
        document = BuildQueryData(document, rootElement, withParameters, withHistories)

        ' Each builder receives the document returned by the previous one, so an override may
        ' return a different document and the rest of the chain will continue on it.
        document = BuildTableStyles(document, rootElement)

        document = BuildGraphSettings(document, rootElement)
        document = BuildQueryStyles(document, rootElement)
        document = BuildCPGraph2DSetting(document, rootElement)
        document = BuildAdditionalSettings(document, rootElement)

        ' Reached only after all six builders have returned without an exception.
        mvarIsValidDocument = True
        Return document
    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildQueryData( _
                                    ByVal document As CubePlayerXmlDocument, _
                                    ByVal rootElement As XmlElement, _
                                    Optional ByVal saveParameters As Boolean = True, _
                                    Optional ByVal saveHistories As Boolean = True _
                                                ) As CubePlayerXmlDocument

        ' ---------------------
        ' Server name
        ' ---------------------

        Dim item As XmlElement = rootElement.GetElementsByTagName("Server").Item(0)
        ' Server, Database and Cube follow the same pattern: the element is created with a name
        ' attribute, or its existing name attribute is overwritten. The file therefore always
        ' carries the current values.
        If (item Is Nothing) Then
            item = document.CreateElement("Server")
            item.SetAttribute("name", ServerName)
            rootElement.AppendChild(item)
        Else
            item.SetAttribute("name", ServerName)
        End If


        ' ---------------------
        ' DataSource Info
        ' ---------------------
        If rootElement.GetElementsByTagName("datasourceinfo") Is Nothing OrElse _
                rootElement.GetElementsByTagName("datasourceinfo").Item(0) Is Nothing Then
            ' GetElementsByTagName returns a list rather than Nothing. In practice the creation
            ' path runs when Item(0) on that list is Nothing, that is, when no datasourceinfo
            ' element exists yet.
            item = document.CreateElement("datasourceinfo")
            item.SetAttribute("name", DataSourceInfo)
            rootElement.AppendChild(item)
        Else
            item = rootElement.GetElementsByTagName("datasourceinfo").Item(0)
            If (item Is Nothing) Then
                item = document.CreateElement("datasourceinfo")
                item.SetAttribute("name", DataSourceInfo)
                rootElement.AppendChild(item)
            Else
                item.SetAttribute("name", DataSourceInfo)
            End If
        End If

        ' ---------------------
        ' Database name
        ' ---------------------
        item = rootElement.GetElementsByTagName("Database").Item(0)
        If (item Is Nothing) Then
            item = document.CreateElement("Database")
            item.SetAttribute("name", DatabaseName)
            rootElement.AppendChild(item)
        Else
            item.SetAttribute("name", DatabaseName)
        End If

        ' ---------------------
        ' Cube name
        ' ---------------------

        item = rootElement.GetElementsByTagName("Cube").Item(0)
        If (item Is Nothing) Then
            item = document.CreateElement("Cube")
            item.SetAttribute("name", CubeName)
            rootElement.AppendChild(item)
        Else
            item.SetAttribute("name", CubeName)
        End If

        ' ---------------------
        ' MdxCommand (Mdx command is saved as CDATA)
        ' ---------------------
        document = BuildMdxCommand(document, rootElement)

        ' ---------------------
        ' QueryHistories
        ' Create xml node but remove all history entries from the xml
        ' ---------------------
        If saveHistories Then
            ' saveHistories is passed inverted as buildEmpty, so False keeps the
            ' QueryInternalQueries element but clears all of its children.
            document = BuildQueryHistories(document, rootElement, False)
        Else
            document = BuildQueryHistories(document, rootElement, True)
        End If

        ' ---------------------
        ' QueryParameters
        ' ---------------------
        If saveParameters Then
            ' The parameter content is copied from MdxParametersNode on each build and replaces
            ' whatever children the element had. Only the element itself is reused.
            item = rootElement.GetElementsByTagName("QueryParameters").Item(0)
            If (item Is Nothing) Then
                item = document.CreateElement("QueryParameters")
                item.InnerXml = Me.MdxParametersNode.InnerXml
                rootElement.AppendChild(item)
            Else
                item.InnerXml = Me.MdxParametersNode.InnerXml
            End If
        Else
            ' Without parameters, the element is still kept or created but emptied, so the file
            ' always has a QueryParameters node.
            item = rootElement.GetElementsByTagName("QueryParameters").Item(0)
            If (item IsNot Nothing) Then
                item.InnerXml = ""

            Else
                item = document.CreateElement("QueryParameters")
                item.InnerXml = ""
                rootElement.AppendChild(item)
            End If
        End If


        ' ---------------------
        ' Query Layouts
        ' ---------------------
        item = rootElement.GetElementsByTagName("QueryLayouts").Item(0)
        ' QueryLayouts and QueryProperties are only guaranteed to exist. Their contents are not
        ' written by this method.
        If (item Is Nothing) Then
            item = document.CreateElement("QueryLayouts")
            rootElement.AppendChild(item)
        End If

        ' ---------------------
        ' Query Properties
        ' ---------------------
        item = rootElement.GetElementsByTagName("QueryProperties").Item(0)
        If (item Is Nothing) Then
            item = document.CreateElement("QueryProperties")
            rootElement.AppendChild(item)
        End If

        ' ---------------------
        ' Query NonEmptyCrossJoin
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemNonEmptyCrossJoin, _
                                    "NonEmptyCrossjoin", _
                                    Xml.XmlConvert.ToString(False))

        ' ---------------------
        ' Query DiscardEmptyRows
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemDiscardEmptyRows, _
                                    "DiscardEmptyRows", _
                                    Xml.XmlConvert.ToString(True))

        ' ---------------------
        ' Query DiscardEmptyColumns
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemDiscardEmptyColumns, _
                                    "DiscardEmptyColumns", _
                                    Xml.XmlConvert.ToString(True))

        ' ---------------------
        ' Query AllowOnlyDistinctMembers
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemAllowOnlyDistinctMembers, _
                                    "AllowOnlyDistinctMembers", _
                                    Xml.XmlConvert.ToString(False))

        ' ---------------------
        ' Query MeasureInColumn
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemMeasureInColumn, _
                                    "MeasureInColumn", _
                                    Xml.XmlConvert.ToString(True))

        ' ---------------------
        ' Query AutoExecution
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemAutoExecution, _
                                    "AutoExecution", _
                                    Xml.XmlConvert.ToString(True))


        ' ---------------------
        ' Query Show2DGraph
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemShow2DGraph, _
                                    "Show2DGraph", _
                                    Xml.XmlConvert.ToString(False))

        ' ---------------------
        ' Query ShowCurrentmemberGraph
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemShowCurrentmemberGraph, _
                                    "ShowCurrentmemberGraph", _
                                    Xml.XmlConvert.ToString(False))

        ' ---------------------
        ' Query DisplayMode
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemTableDisplayMode, _
                                    "TableDisplayMode", _
                                    QueryContext.DisplayModeEnum.TableCellProperty.ToString())

        ' ---------------------
        ' Query GridResultsMode
        ' ---------------------
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemTableResultsDisplay, _
                                    "TableResultsDisplay", _
                                    QueryContext.GridResultsModeEnum.RealValue.ToString())

        ' The flags above get defaults only when their element is new and their field is unbound.
        ' On a fresh document DiscardEmptyRows becomes a value attribute holding "true", because
        ' XmlConvert writes booleans in lowercase. TableDisplayMode receives the enum member name
        ' TableCellProperty through ToString. Existing elements keep their loaded values.
        Return document
    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildMdxCommand( _
                                        ByVal document As CubePlayerXmlDocument, _
                                        ByVal rootElement As XmlElement _
                                                ) As CubePlayerXmlDocument
        Dim cd As String = ""
        Dim item As XmlElement
        Dim cdata As XmlCDataSection

        ' With parameters the stored command is mvarDefaultMdxCommand, otherwise mvarMdxCommand.
        ' Which one ends up in the file depends only on HasParameters at build time.
        If Me.HasParameters Then
            cd = Me.mvarDefaultMdxCommand
        Else
            cd = Me.mvarMdxCommand
        End If

        ' ---------------------
        ' Check is QueryCommand node already exist
        ' ---------------------
        item = rootElement.GetElementsByTagName("QueryCommand").Item(0)
        ' A missing QueryCommand element is created and appended to the root, and the command text
        ' is stored as its single CDATA child.
        If (item Is Nothing) Then
            ' QueryCommand node not exist
            item = document.CreateElement("QueryCommand")
            rootElement.AppendChild(item)
            cdata = document.CreateCDataSection(cd)
            item.AppendChild(cdata)
        Else
            ' An existing element's first child is assumed to be a CDATA section. DirectCast
            ' throws if that child is a text or element node, and only its Data is replaced, so
            ' any further children stay.
            If item.ChildNodes.Count > 0 Then
                cdata = DirectCast(item.ChildNodes(0), XmlCDataSection)
                cdata.Data = cd
            Else
                cdata = document.CreateCDataSection(cd)
                item.AppendChild(cdata)
            End If
        End If

        Return document
    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildQueryHistories( _
                            ByVal document As CubePlayerXmlDocument, _
                            ByVal rootElement As XmlElement, _
                            Optional ByVal buildEmpty As Boolean = False _
                                                  ) As CubePlayerXmlDocument
        ' QueryInternalQueries is always ensured under the root before any other decision, so both
        ' the empty and the full path leave the element in place.
        Dim item As XmlElement = rootElement.GetElementsByTagName("QueryInternalQueries").Item(0)
        If (item Is Nothing) Then
            item = document.CreateElement("QueryInternalQueries")
            rootElement.AppendChild(item)
        End If

        ' Clearing on this path does not touch mvarItemQueryInternalQueries. A field bound earlier
        ' keeps its own history content for later builds.
        If buildEmpty Then
            item.InnerXml = ""

            Return document
        End If

        ' The first call binds the field to the document element and keeps whatever histories that
        ' element already holds, for example from a loaded file.
        If (mvarItemQueryInternalQueries Is Nothing) Then
            mvarItemQueryInternalQueries = item

        Else
            ' Later calls copy the field's children into the element. When the field is that same
            ' element, the assignment re-parses its own content and leaves it unchanged.
            item.InnerXml = mvarItemQueryInternalQueries.InnerXml
        End If

        Return document
    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildTableStyles( _
                                ByVal document As CubePlayerXmlDocument, _
                                ByVal rootElement As XmlElement _
                                                    ) As CubePlayerXmlDocument
        ' Default styles are available only when both Client and Client.DefaultTableStyle are set.
        ' Without them every style below gets an empty CDATA section.
        Dim HasDefaultStyles As Boolean = False
        If Not Me.Client Is Nothing Then
            If Not Me.Client.DefaultTableStyle Is Nothing Then
                HasDefaultStyles = True
            End If
        End If

        Dim stl As String = ""
        ' The client style's ToString text becomes the CDATA content, and it is only written when
        ' the element is new and its field is unbound. Existing style elements keep their stored
        ' text.
        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableRowHeaderStyle.ToString, "")
        ' Empty strings for defaultValue and attributeName send CreateDocElement down its CDATA
        ' branch, because stl is never Nothing.
        document = CreateDocElement(document, _
                            rootElement, _
                            mvarItemQueryTableRowHeaderStyle, _
                            "TableRowHeaderStyle", _
                            "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableColumnHeaderStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableColumnHeaderStyle, _
                                    "TableColumnHeaderStyle", _
                                    "", "", stl)


        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableExtraRowHeaderStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableExtraRowHeaderStyle, _
                                    "TableExtraRowHeaderStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableExtraColumnHeaderStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableExtraColumnHeaderStyle, _
                                    "TableExtraColumnHeaderStyle", _
                                    "", "", stl)


        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableDataStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableDataStyle, _
                                    "DataStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryTableEmptyAreaStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableEmptyAreaStyle, _
                                    "EmptyArea", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QuerySumsRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQuerySumsRightStyle, _
                                    "QuerySumsRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QuerySumsBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQuerySumsBottomStyle, _
                                    "QuerySumsBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QuerySumsRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQuerySumsRightBottomStyle, _
                                    "QuerySumsRightBottomStyle", _
                                    "", "", stl)


        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSetRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSetRightStyle, _
                                    "QueryPercentInSetRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSetBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSetBottomStyle, _
                                    "QueryPercentInSetBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSetRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSetRightBottomStyle, _
                                    "QueryPercentInSetRightBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSeriesRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSeriesRightStyle, _
                                    "QueryPercentInSeriesRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSeriesBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSeriesBottomStyle, _
                                    "QueryPercentInSeriesBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryPercentInSeriesRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryPercentInSeriesRightBottomStyle, _
                                    "QueryPercentInSeriesRightBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryMaxStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryMaxStyle, _
                                    "QueryMaxStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryMinStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryMinStyle, _
                                    "QueryMinStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryAverageRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryAverageRightStyle, _
                                    "QueryAverageRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryAverageBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryAverageBottomStyle, _
                                    "QueryAverageBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryAverageRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryAverageRightBottomStyle, _
                                    "QueryAverageRightBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryRankRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryRankRightStyle, _
                                    "QueryRankRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryRankBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryRankBottomStyle, _
                                    "QueryRankBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryRankRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryRankRightBottomStyle, _
                                    "QueryRankRightBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryDifferenceRightStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryDifferenceRightStyle, _
                                    "QueryDifferenceRightStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryDifferenceBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryDifferenceBottomStyle, _
                                    "QueryDifferenceBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryDifferenceRightBottomStyle.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryDifferenceRightBottomStyle, _
                                    "QueryDifferenceRightBottomStyle", _
                                    "", "", stl)

        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QuerySubtotalStyle.ToString, "")

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQuerySubtotalStyle, _
                                    "QuerySubtotalStyle", _
                                    "", "", stl)


        'Additional settings that affect Style of Table
        '*********************************************
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableRowHeaderLength, _
                                    "TableRowHeaderLength", _
                                    "0")

        ' Unlike the styles, both header lengths are stored as a value attribute holding "0"
        ' rather than as CDATA.
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryTableColumnHeaderLength, _
                                    "TableColumnHeaderLength", _
                                    "0")


        ' The style type uses the same CDATA pattern as the styles and is the last table element
        ' appended on a fresh document.
        stl = If(HasDefaultStyles, Me.Client.DefaultTableStyle.QueryStyleType_Table.ToString, "")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemQueryStyleType_Table, _
                                    "TableStyleType", _
                                    "", "", stl)
        '*********************************************
        Return document
    End Function


    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildGraphSettings( _
                                ByVal document As CubePlayerXmlDocument, _
                                ByVal rootElement As XmlElement _
                                                    ) As CubePlayerXmlDocument


        ' Graph defaults are stored as strings in a value attribute. The numeric ones, such as "1"
        ' here or "10", "2", "85" and "25" below, are written verbatim with no range check.
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarItemGraphType, _
                                    "GraphType", _
                                    "1")


        ' The fields passed here are XmlElement references bound by CreateDocElement, not Boolean
        ' values. After the first build each field points at its element in the document.
        document = CreateDocElement(document, _
                                    rootElement, _
                                    Me.mvarShowLegend, _
                                    "GraphShowLegend", _
                                     Xml.XmlConvert.ToString(False))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    Me.mvarShowLabels, _
                                    "GraphShowLabels", _
                                    Xml.XmlConvert.ToString(False))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    Me.mvarShowLabelsX, _
                                    "GraphShowLabelsX", _
                                     Xml.XmlConvert.ToString(True))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    Me.mvarShowLabelsY, _
                                    "GraphShowLabelsY", _
                                     Xml.XmlConvert.ToString(True))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShowInverted, _
                                    "GraphShowInverted", _
                                     Xml.XmlConvert.ToString(False))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShowOutline, _
                                    "GraphShowOutline", _
                                    Xml.XmlConvert.ToString(True))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShowStacked, _
                                    "GraphShowStacked", _
                                     Xml.XmlConvert.ToString(True))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarDrawGradient, _
                                    "GraphDrawGradient", _
                                    Xml.XmlConvert.ToString(False))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarDrawHatched, _
                                    "GraphDrawHatched", _
                                    Xml.XmlConvert.ToString(False))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarGridLinesAxisX, _
                                    "GraphGridLinesAxisX", _
                                    Xml.XmlConvert.ToString(True))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarGridLinesAxisY, _
                                    "GraphGridLinesAxisY", _
                                    Xml.XmlConvert.ToString(True))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarAxisXReversed, _
                                    "GraphAxisXReversed", _
                                    Xml.XmlConvert.ToString(False))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarAxisXVisible, _
                                    "GraphAxisXVisible", _
                                    Xml.XmlConvert.ToString(True))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarAxisYReversed, _
                                    "GraphAxisYReversed", _
                                    Xml.XmlConvert.ToString(False))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarAxisYVisible, _
                                    "GraphAxisYVisible", _
                                    Xml.XmlConvert.ToString(True))


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShow3D, _
                                    "GraphShow3D", _
                                    Xml.XmlConvert.ToString(False))

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShow3DDepth, _
                                    "GraphShow3DDepth", _
                                    "10")

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShow3DElevation, _
                                    "GraphShow3DElevation", _
                                    "10")

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShow3DRotation, _
                                    "GraphShow3DRotation", _
                                    "10")
        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarShow3DShading, _
                                    "GraphShow3DShading", _
                                    "2")


        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarClusterOverlap, _
                                    "GraphClusterOverlap", _
                                    "0")

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarClusterWidth, _
                                    "GraphClusterWidth", _
                                    "85")

        document = CreateDocElement(document, _
                                    rootElement, _
                                    mvarOffset, _
                                    "GraphOffset", _
                                    "25")

        ' NameOf yields the literal text "Vertical", so the default is the enum member's name
        ' rather than its numeric value.
        document = CreateDocElement(document, _
                                   rootElement, _
                                    mvarItemPanelDirection, _
                                    "PanelDirection", _
                                    NameOf(QueryDocumentDirection.Vertical))

        ' XmlConvert turns 0 into "0", the same text the header lengths use.
        document = CreateDocElement(document, _
                                   rootElement, _
                                    mvarItemPanelLag, _
                                    "PanelLag", _
                                    XmlConvert.ToString(0))


        ' An empty cdata string gives GraphLastMeasure an empty CDATA section instead of a value
        ' attribute.
        document = CreateDocElement(document, _
                                   rootElement, _
                                    mvarLastMeasure, _
                                    "GraphLastMeasure", _
                                    "", "", "")


        ' The schema name comes from the client's default color schema when one is set, and
        ' otherwise from the literal "Red Sky". Either way it is written only into a newly created
        ' element.
        If (Not Me.Client Is Nothing) AndAlso _
                        Not Me.Client.DefaultQueryGraphColorSchema Is Nothing Then
            document = CreateDocElement(document, _
                                       rootElement, _
                                        mvarSchemaName, _
                                        "GraphSchemaName", _
                                        "", "", _
                                        Me.Client.DefaultQueryGraphColorSchema.ItemName)

        Else
            document = CreateDocElement(document, _
                                       rootElement, _
                                        mvarSchemaName, _
                                        "GraphSchemaName", _
                                        "", "", _
                                        "Red Sky")

        End If

        ' All graph elements are appended in the order of the calls above, the first time a
        ' document is built.
        Return document

    End Function

    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    '-----------------------------------------------------------------------------
    Public Overridable Function BuildCPGraph2DSetting( _
                                ByVal document As CubePlayerXmlDocument, _
                                ByVal rootElement As XmlElement _
                                                    ) As CubePlayerXmlDocument

        Dim crUpdate As Boolean = False
        Dim g2DSetting As XmlElement = Nothing

        ' mvarItemRoot is set to the root element used by this build, so it follows whichever root
        ' was passed to BuildXmlDocument most recently.
        mvarItemRoot = rootElement

        ' *******************************************************
        '   CPGraph2DSetting
        ' *******************************************************
        mvarItemCPGraph2DSetting = rootElement.GetElementsByTagName(GetType(CPGraph2DSetting).Name).Item(0)
        ' The element name is the simple type name CPGraph2DSetting, taken from GetType, so
        ' renaming that type changes the element name that is looked up and written.
        If (mvarItemCPGraph2DSetting Is Nothing) Then
            mvarItemCPGraph2DSetting = document.CreateElement(GetType(CPGraph2DSetting).Name)
            rootElement.AppendChild(mvarItemCPGraph2DSetting)
            ' When Me.Client is set and the element is missing, its default 2D settings are
            ' read here.
            If Me.Client IsNot Nothing Then mvarItemCPGraph2DSetting.InnerXml = Me.Client.DefaultCPGraph2DSetting.GetInnerXML

        End If

        ' The inner XML is replaced by GetGraph2DStyleInnerXML on every call, whether the element
        ' was just created or already existed in a loaded document.
        mvarItemCPGraph2DSetting.InnerXml = GetGraph2DStyleInnerXML()

        ' Unlike most builders here, this one writes directly into the document element and does
        ' not go through CreateDocElement.
        Return document

    End Function

End Class
#End Region

#End Region

#Region "Events"
#End Region

#Region "Structures"
#End Region

#End Region
