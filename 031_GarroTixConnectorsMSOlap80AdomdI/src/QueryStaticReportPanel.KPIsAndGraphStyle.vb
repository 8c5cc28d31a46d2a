' Stores a static report panel's graph style, measure styles, KPI list and connection target as
' XML elements inside the shared QueryStaticReport.QueryDocument, and persists edits with
' QueryStaticReport.SaveDocument(). Each property reads its value from an XmlElement field
' (mvarShowOutline, mvarLastMeasure, mvarItemKPIAxis and so on) and falls back to a default when
' that element is missing or not in the expected shape. String values are kept as a CDATA first
' child, and some setters create the element under mvarItemRoot on first write. KPIs are written
' into the XML by AddKPIS and parsed back lazily by KPIS into the cached mvarKPIS collection.
' ChangeConnection rewrites the server, database and cube names, and on a cube change it also
' rewrites the stored MDX through QueryMDXParser.
#Region " Imports "

Imports System.Xml
Imports System.Security.Cryptography

Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports SP.Utility

#End Region
'   ==================================

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject

    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle


#Region " Declarations "

    ''' <summary>
    ''' Cached graph settings object tied to the CPGraph2DSetting element; SetGraph2DStyleInnerXML
    ''' sets it to Nothing after replacing that element's XML, so the object no longer stands for
    ''' the old content.
    ''' </summary>
    Private WithEvents mvarCPGraph2DSetting As CPGraph2DSetting

#End Region

#Region " Query Outline Properties...  "

    Public Property ShowOutline() As Boolean Implements IQueryGraphStyle.ShowOutline
        Get
            ' The value is read only when the element's first attribute is named "value"; a
            ' missing element, another attribute order or a blank value all give False.
            If mvarShowOutline Is Nothing OrElse mvarShowOutline.Attributes.Count <= 0 OrElse Not mvarShowOutline.Attributes(0).Name = "value" OrElse mvarShowOutline.Attributes(0).Value Is Nothing OrElse mvarShowOutline.Attributes(0).Value.Trim() = "" Then Return False
            Try
                ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0" (trimmed); any other
                ' text throws and the Catch turns it into False.
                Return XmlConvert.ToBoolean(mvarShowOutline.Attributes(0).Value)
            Catch ex As Exception
                Return False
            End Try

        End Get
        Set(ByVal Value As Boolean)
            ' XmlConvert.ToString writes lowercase "true"/"false", which the getter reads back;
            ' every assignment saves the whole document.
            mvarShowOutline.SetAttribute("value", XmlConvert.ToString(Value))
            QueryStaticReport.SaveDocument()
        End Set
    End Property

    Public Property ShowStacked() As Boolean Implements IQueryGraphStyle.ShowStacked
        Get
            ' Same rule as ShowOutline: only a first attribute named "value" with non-blank text
            ' counts, and otherwise the result is False.
            If mvarShowStacked Is Nothing OrElse mvarShowStacked.Attributes.Count <= 0 OrElse Not mvarShowStacked.Attributes(0).Name = "value" OrElse mvarShowStacked.Attributes(0).Value Is Nothing OrElse mvarShowStacked.Attributes(0).Value.Trim() = "" Then Return False
            Try
                Return XmlConvert.ToBoolean(mvarShowStacked.Attributes(0).Value)
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Writes "true"/"false" and saves straight away, so each toggle costs one document
            ' save.
            mvarShowStacked.SetAttribute("value", XmlConvert.ToString(Value))
            QueryStaticReport.SaveDocument()
        End Set
    End Property
#End Region

#Region " Measure Style .... "

    Public Property LastMeasure() As String Implements IQueryGraphStyle.LastMeasure
        Get
            ' The measure name is stored as a CDATA section that is the element's first child; a
            ' text node or any other first child is ignored and the result is "".
            Dim rValue As String

            rValue = ""

            If mvarLastMeasure Is Nothing Then Return rValue
            If mvarLastMeasure.ChildNodes Is Nothing Then Return rValue
            If mvarLastMeasure.ChildNodes.Count <= 0 Then Return rValue

            If mvarLastMeasure.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim CData As XmlCDataSection = mvarLastMeasure.ChildNodes(0)
                rValue = CData.Value
            End If

            ' Trimmed before returning, so a stored CDATA of "  Sales " reads back as "Sales".
            Return rValue.Trim()

        End Get
        Set(ByVal Value As String)
            ' First write: creates a GraphLastMeasure element under mvarItemRoot, puts the value
            ' in a new CDATA child, saves, and stops.
            If mvarLastMeasure Is Nothing Then
                mvarLastMeasure = QueryStaticReport.QueryDocument.CreateElement("GraphLastMeasure")
                mvarItemRoot.AppendChild(mvarLastMeasure)

                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarLastMeasure.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            ' The element exists but has no children, so a CDATA child is appended rather than a
            ' new element being created.
            If mvarLastMeasure.ChildNodes Is Nothing Or mvarLastMeasure.ChildNodes.Count <= 0 Then
                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarLastMeasure.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            ' Only an existing CDATA first child is overwritten; if the first child is another
            ' node type, nothing changes and no save happens.
            If mvarLastMeasure.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim CData As XmlCDataSection = mvarLastMeasure.ChildNodes(0)
                CData.Value = Value
                QueryStaticReport.SaveDocument()
            End If

        End Set
    End Property


    Public Property SchemaName() As String Implements IQueryGraphStyle.SchemaName
        Get
            Dim rValue As String

            ' "Red Sky" is returned when there is no element, no children, or a non-CDATA first
            ' child; an existing but empty CDATA returns "" instead of the default.
            rValue = "Red Sky"

            If mvarSchemaName Is Nothing Then Return rValue
            If mvarSchemaName.ChildNodes Is Nothing Then Return rValue
            If mvarSchemaName.ChildNodes.Count <= 0 Then Return rValue

            If mvarSchemaName.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim CData As XmlCDataSection = mvarSchemaName.ChildNodes(0)
                rValue = CData.Value
            End If

            Return rValue.Trim()

        End Get
        Set(ByVal Value As String)
            ' Same three-case write as LastMeasure: create a GraphSchemaName element with CDATA,
            ' add CDATA to an empty element, or overwrite an existing CDATA first child.
            If mvarSchemaName Is Nothing Then
                mvarSchemaName = QueryStaticReport.QueryDocument.CreateElement("GraphSchemaName")
                mvarItemRoot.AppendChild(mvarSchemaName)

                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarSchemaName.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            If mvarSchemaName.ChildNodes Is Nothing Or mvarSchemaName.ChildNodes.Count <= 0 Then
                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarSchemaName.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            If mvarSchemaName.ChildNodes(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
                Dim CData As XmlCDataSection = mvarSchemaName.ChildNodes(0)
                CData.Value = Value
                QueryStaticReport.SaveDocument()
            End If

        End Set
    End Property

    ''' <summary>
    ''' Resolves a color schema from Client.QueryGraphColorSchemas, preferring the named one and
    ''' falling back to the collection's first entry.
    ''' </summary>
    Public Function GetColorSchema(Optional ByVal MySchemaName As String = "") As QueryGraphColorSchema Implements IQueryGraphStyle.GetColorSchema
        Try
            Dim rValue As QueryGraphColorSchema

            rValue = Nothing

            ' An empty argument means "use the panel's own SchemaName", which itself defaults to
            ' "Red Sky" when nothing is stored.
            If MySchemaName = "" Then MySchemaName = SchemaName

            If Not Client Is Nothing AndAlso Not Client.QueryGraphColorSchemas Is Nothing Then
                If Client.QueryGraphColorSchemas.Count > 0 Then
                    ' The first schema is taken as the fallback before the name lookup. For
                    ' example, with schemas A and B and name "X" where the indexer returns
                    ' Nothing, the result is A.
                    rValue = Client.QueryGraphColorSchemas(0)
                    If Not Client.QueryGraphColorSchemas(MySchemaName) Is Nothing Then
                        rValue = Client.QueryGraphColorSchemas(MySchemaName)
                    End If

                End If
            End If

            ' Nothing is returned when there is no Client, no schema collection or an empty one;
            ' an exception inside the lookup is swallowed and also yields Nothing rather than the
            ' first schema.
            Return rValue

        Catch ex As Exception

        End Try

        Return Nothing

    End Function
#End Region

#Region " Static Graph Panel Support   .... "

    Public Overrides ReadOnly Property ModuleName() As String
        Get
            ' Uses the runtime type, so a derived class reports its own full name and not
            ' QueryStaticReportPanel's.
            Return Me.GetType().FullName
        End Get
    End Property


    Public Overrides Property ItemComments() As String
        Get
            Dim rValue As String

            rValue = ""

            If mvarItemComments Is Nothing Then Return rValue
            If mvarItemComments.ChildNodes Is Nothing Then Return rValue
            If mvarItemComments.ChildNodes.Count <= 0 Then Return rValue

            ' Type test by exact type identity; it has the same effect as the FullName string
            ' comparison used by LastMeasure and SchemaName.
            If mvarItemComments.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                Dim CData As XmlCDataSection = mvarItemComments.ChildNodes(0)
                rValue = CData.Value
            End If

            Return rValue.Trim()

        End Get
        Set(ByVal Value As String)
            ' Comments follow the same CDATA storage scheme, with an element named "Comments"
            ' created under mvarItemRoot on first write.
            If mvarItemComments Is Nothing Then
                mvarItemComments = QueryStaticReport.QueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)

                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            If mvarItemComments.ChildNodes Is Nothing Or mvarItemComments.ChildNodes.Count <= 0 Then
                Dim cData As XmlCDataSection

                cData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemComments.AppendChild(cData)

                QueryStaticReport.SaveDocument()
                Return
            End If

            If mvarItemComments.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                Dim CData As XmlCDataSection = mvarItemComments.ChildNodes(0)
                CData.Value = Value
                QueryStaticReport.SaveDocument()
            End If

        End Set
    End Property


    Public Property Show2DGraph() As Boolean

        Get
            ' Unlike ShowOutline, this getter does not use XmlConvert; the value must be non-blank
            ' and in the first attribute named "value".
            If mvarItemShow2DGraph Is Nothing OrElse mvarItemShow2DGraph.Attributes.Count <= 0 OrElse Not mvarItemShow2DGraph.Attributes(0).Name = "value" OrElse mvarItemShow2DGraph.Attributes(0).Value Is Nothing OrElse mvarItemShow2DGraph.Attributes(0).Value.Trim() = "" Then Return False
            ' Compared case-insensitively against "TRUE" and "FALSE" only, so "True" reads as True
            ' but "1" reads as False.
            Dim MyValue As String = mvarItemShow2DGraph.Attributes(0).Value.ToUpper()
            If MyValue = "TRUE" Then
                Return True
            ElseIf MyValue = "FALSE" Then
                Return False
            End If

            Return False

        End Get

        Set(ByVal Value As Boolean)
            ' The setter never creates the element; with no element the assignment is silently
            ' dropped and nothing is saved.
            If mvarItemShow2DGraph Is Nothing Then Return
            mvarItemShow2DGraph.SetAttribute("value", XmlConvert.ToString(Value))
            QueryStaticReport.SaveDocument()
        End Set

    End Property

    ''' <summary>
    ''' Retargets the panel by rewriting the "name" attribute of the server, database and cube
    ''' elements; for each argument, "*" or "" means leave that part unchanged.
    ''' </summary>
    Public Sub ChangeConnection(Optional ByRef MyServerName As String = "", Optional ByRef MyDatabaseName As String = "", Optional ByRef MyCubeName As String = "")
        If mvarItemServer Is Nothing Then Return
        If mvarItemDatabase Is Nothing Then Return
        If mvarItemCube Is Nothing Then Return
        ' Collects whether anything changed so the document is saved at most once, after all three
        ' parts are handled.
        Dim mvarSaveDocument As Boolean = False

        Try
            '   Update server .... 
            If MyServerName <> "*" Then
                If MyServerName <> "" Then
                    ' Case-insensitive comparison, so "SRV01" against a stored "srv01" is treated
                    ' as unchanged and triggers no write or save.
                    If Not MyServerName.ToUpper().Equals(mvarItemServer.Attributes(0).Value.ToUpper()) Then
                        If Not mvarItemServer Is Nothing Then
                            If mvarItemServer.Attributes.Count > 0 Then
                                ' The new name is written only when the first attribute is named
                                ' "name"; the matching cached field (mvarServerName) is updated
                                ' alongside it so both stay in step.
                                If mvarItemServer.Attributes(0).Name = "name" Then
                                    mvarItemServer.Attributes(0).Value = MyServerName
                                    mvarServerName = MyServerName
                                    mvarSaveDocument = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '   Update database .... 
            If MyDatabaseName <> "*" Then
                If MyDatabaseName <> "" Then
                    If Not MyDatabaseName.ToUpper().Equals(mvarItemDatabase.Attributes(0).Value.ToUpper()) Then
                        If Not mvarItemDatabase Is Nothing Then
                            If mvarItemDatabase.Attributes.Count > 0 Then
                                If mvarItemDatabase.Attributes(0).Name = "name" Then
                                    mvarItemDatabase.Attributes(0).Value = MyDatabaseName
                                    mvarDatabaseName = MyDatabaseName
                                    mvarSaveDocument = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '   Update cube .... 
            If MyCubeName <> "*" Then
                If MyCubeName <> "" Then
                    ' A cube change does more than the server or database changes, because the MDX
                    ' text names the cube and must be rewritten too.
                    If Not MyCubeName.ToUpper().Equals(mvarItemCube.Attributes(0).Value.ToUpper()) Then
                        If Not mvarItemCube Is Nothing Then
                            If mvarItemCube.Attributes.Count > 0 Then
                                If mvarItemCube.Attributes(0).Name = "name" Then
                                    mvarItemCube.Attributes(0).Value = MyCubeName
                                    mvarCubeName = MyCubeName

                                    '   Process the MDX statement ... 
                                    Dim MyMdxCommand As String

                                    ' Reads the current MDX through the MdxCommand property; an
                                    ' empty command skips the rewrite, but the cube name change is
                                    ' still saved.
                                    MyMdxCommand = MdxCommand
                                    If MyMdxCommand <> "" Then
                                        If Not mvarItemMdxCommandCData Is Nothing Then
                                            Dim mvarParser As New QueryMDXParser(MyMdxCommand)

                                            ' QueryMDXParser.ChangeCubeName produces the rewritten
                                            ' statement; an empty result leaves both the cached
                                            ' mvarMdxCommand and the stored CDATA as they were.
                                            MyMdxCommand = mvarParser.ChangeCubeName(MyCubeName)
                                            If MyMdxCommand <> "" Then
                                                mvarMdxCommand = MyMdxCommand
                                                ' Both the cached command and its CDATA node are
                                                ' updated, so the in-memory value and the saved XML
                                                ' match.
                                                mvarItemMdxCommandCData.Value = MyMdxCommand
                                            End If
                                        End If
                                    End If

                                    mvarSaveDocument = True
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            '   See if we should save document ... 
            If mvarSaveDocument Then
                ' If an exception occurs earlier, the Catch ends the method without reaching this
                ' save, so edits already made to the XML stay in memory but are not saved.
                QueryStaticReport.SaveDocument()
            End If

        Catch ex As Exception

        End Try
    End Sub

    '   Adds the KPIS to the Consuming DB .... 
    Public Sub AddKPIS(ByRef MyQueryMeasures As QueryMeasures)
        ' Serializes the KPI of each measure into the document; measures whose KPI is Nothing are
        ' skipped.
        Try
            If MyQueryMeasures Is Nothing Then Return
            If MyQueryMeasures.Count <= 0 Then Return
            If QueryStaticReport.QueryDocument Is Nothing Then Return
            Dim mvarItemXMLKPI As XmlElement
            Dim mvarItemXMLTag As XmlElement
            Dim mvarItemXMLCData As XmlCDataSection

            For Each mvarItemKPI As QueryMeasure In MyQueryMeasures
                If Not mvarItemKPI.KPI Is Nothing Then
                    ' The KPI axis element is created lazily on the first measure that has a KPI,
                    ' so a list with no KPIs adds no axis element.
                    If mvarItemKPIAxis Is Nothing Then
                        mvarItemKPIAxis = QueryStaticReport.QueryDocument.CreateElement(ELEMENT_KPI_AXIS)
                        mvarItemRoot.AppendChild(mvarItemKPIAxis)
                    End If

                    ' Each KPI becomes a "KPI" element holding nine CDATA-wrapped children in
                    ' fixed order: Name, StatusExpression, TrendExpression, KPIMeasureNameStatus,
                    ' KPIMeasureNameTrend, IsKPITrend, IsKPIStatus, StatusGraphic, TrendGraphic.
                    mvarItemXMLKPI = QueryStaticReport.QueryDocument.CreateElement("KPI")

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("Name")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.Name)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("StatusExpression")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.StatusExpression)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("TrendExpression")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.TrendExpression)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("KPIMeasureNameStatus")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.KPIMeasureNameStatus)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("KPIMeasureNameTrend")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.KPIMeasureNameTrend)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("IsKPITrend")
                    ' IsKPITrend and IsKPIStatus are read from the measure itself, not from its
                    ' KPI object, and are converted to string for CreateCDataSection.
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.IsKPITrend)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("IsKPIStatus")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.IsKPIStatus)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("StatusGraphic")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.StatusGraphic)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    mvarItemXMLTag = QueryStaticReport.QueryDocument.CreateElement("TrendGraphic")
                    mvarItemXMLCData = QueryStaticReport.QueryDocument.CreateCDataSection(mvarItemKPI.KPI.TrendGraphic)
                    mvarItemXMLTag.AppendChild(mvarItemXMLCData)
                    mvarItemXMLKPI.AppendChild(mvarItemXMLTag)

                    ' Entries are appended and never matched against existing ones, so calling
                    ' AddKPIS twice with the same measures stores each KPI twice.
                    mvarItemKPIAxis.AppendChild(mvarItemXMLKPI)
                End If

            Next mvarItemKPI

            ' Saved once after the loop; this runs whenever the collection is non-empty, even if
            ' no measure had a KPI. The mvarKPIS cache is not touched here.
            QueryStaticReport.SaveDocument()

        Catch ex As Exception

        End Try
    End Sub


    Public ReadOnly Property IsKPIDefined() As Boolean
        Get
            ' Looks only at the cached mvarKPIS collection and does not parse the XML, so it
            ' reports KPIs that an earlier KPIS read or another addition has already placed there.
            If mvarKPIS Is Nothing Then mvarKPIS = New QueryStaticReportKPIs
            Return mvarKPIS.Count > 0
        End Get

    End Property

    Public ReadOnly Property KPIS() As QueryStaticReportKPIs
        Get
            ' Lazy loader: XML is parsed only while the cache is empty, so once it holds KPIs,
            ' later changes to the KPI axis XML are not picked up.
            If mvarKPIS Is Nothing Then mvarKPIS = New QueryStaticReportKPIs

            If mvarKPIS.Count > 0 Then Return mvarKPIS
            If mvarItemKPIAxis Is Nothing Then Return mvarKPIS
            ' The stored axis must carry the ELEMENT_KPI_AXIS name; any other element leaves the
            ' collection empty.
            If Not mvarItemKPIAxis.Name.Equals(ELEMENT_KPI_AXIS) Then Return mvarKPIS
            If mvarItemKPIAxis.ChildNodes Is Nothing Then Return mvarKPIS
            If mvarItemKPIAxis.ChildNodes.Count = 0 Then Return mvarKPIS
            Try
                ' Each child is handed to QueryStaticReportKPI and kept only if IsValid; a child
                ' that is not an XmlElement makes the For Each cast throw, and the Catch keeps the
                ' KPIs loaded up to that point.
                For Each xmlItem As XmlElement In mvarItemKPIAxis.ChildNodes
                    Dim mvarKPI As New QueryStaticReportKPI(xmlItem)
                    If mvarKPI.IsValid Then mvarKPIS.Add(mvarKPI)
                Next xmlItem
            Catch ex As Exception

            End Try

            ' If no child was valid, the cache stays empty and the next read parses the XML again.
            Return mvarKPIS

        End Get

    End Property

#End Region

#Region " Extended Grahp 2D Setting .... "

    ''' <summary>
    ''' Returns the stored 2D graph settings markup, or "" when there is no such element.
    ''' </summary>
    Public Overridable Function GetGraph2DStyleInnerXML() As String
        Dim rValue As String = ""

        If mvarItemCPGraph2DSetting Is Nothing Then
            ' When the element is missing, CPGraph2DSetting is read first and the element is
            ' checked again afterwards, so any element that read produces is picked up by the
            ' second check.
            If CPGraph2DSetting Is Nothing Then
                Return rValue
            End If
        End If

        If mvarItemCPGraph2DSetting Is Nothing Then Return rValue

        Return mvarItemCPGraph2DSetting.InnerXml

    End Function

    ''' <summary>
    ''' Replaces the whole content of the 2D graph settings element with the given markup; Nothing
    ''' is ignored, while "" clears the content.
    ''' </summary>
    Public Overridable Sub SetGraph2DStyleInnerXML(ByVal MyInnerXML As String)
        If MyInnerXML Is Nothing Then Return
        If mvarItemCPGraph2DSetting Is Nothing Then Return
        If Not mvarItemCPGraph2DSetting.ChildNodes Is Nothing Then
            If mvarItemCPGraph2DSetting.ChildNodes.Count > 0 Then
                ' XmlElement.RemoveAll removes the element's attributes as well as its children
                ' before the new inner XML is set.
                mvarItemCPGraph2DSetting.RemoveAll()
            End If
        End If
        ' Setting InnerXml parses the string; malformed markup throws XmlException, which is not
        ' caught here.
        mvarItemCPGraph2DSetting.InnerXml = MyInnerXML
        mvarCPGraph2DSetting = Nothing
        QueryStaticReport.SaveDocument()

    End Sub

#End Region

#Region " Query Measure Styles .... "

    Public ReadOnly Property QueryMeasureStyles() As QueryMeasureStyles Implements IQueryTableStyle.QueryMeasureStyles
        Get
            ' Created on first access so callers get an empty collection rather than Nothing.
            If mvarQueryMeasureStyles Is Nothing Then mvarQueryMeasureStyles = New QueryMeasureStyles
            Return mvarQueryMeasureStyles
        End Get
    End Property

    ''' <summary>
    ''' Parses the QueryMeasuresStyles element, adds the valid styles to mvarQueryMeasureStyles and
    ''' reports whether that collection is then non-empty.
    ''' </summary>
    Public ReadOnly Property IsMeasureStyleDefined() As Boolean Implements IQueryTableStyle.IsMeasureStyleDefined
        Get
            If mvarItemQueryMeasuresStyle Is Nothing Then Return False
            ' The stored element must be named "QueryMeasuresStyles"; otherwise no styles are
            ' considered defined.
            If Not mvarItemQueryMeasuresStyle.Name.Equals("QueryMeasuresStyles") Then Return False
            If mvarItemQueryMeasuresStyle.ChildNodes Is Nothing Then Return False
            If mvarItemQueryMeasuresStyle.ChildNodes.Count = 0 Then Return False

            If mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                For Each xmlItem As XmlElement In mvarItemQueryMeasuresStyle.ChildNodes
                    ' Only QueryAxisMember children with at least one child element become styles;
                    ' other element names are skipped.
                    If xmlItem.Name.Equals("QueryAxisMember") Then
                        If xmlItem.ChildNodes.Count > 0 Then
                            Dim mvarStyle As New QueryMeasureStyle

                            For Each xmlTag As XmlElement In xmlItem.ChildNodes
                                Select Case xmlTag.Name
                                    Case "MemberUniqueName"
                                        ' MemberUniqueName, MemberCaption and DataStyle are each
                                        ' read from a CDATA first child; an empty tag sets "", and
                                        ' a non-CDATA first child leaves that property at its
                                        ' default.
                                        If xmlTag.ChildNodes Is Nothing Then
                                            mvarStyle.UniqueName = ""
                                        ElseIf xmlTag.ChildNodes.Count <= 0 Then
                                            mvarStyle.UniqueName = ""
                                        ElseIf xmlTag.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                                            Dim CData As XmlCDataSection = xmlTag.ChildNodes(0)
                                            mvarStyle.UniqueName = CData.Value
                                        End If

                                    Case "MemberCaption"
                                        If xmlTag.ChildNodes Is Nothing Then
                                            mvarStyle.Caption = ""
                                        ElseIf xmlTag.ChildNodes.Count <= 0 Then
                                            mvarStyle.Caption = ""
                                        ElseIf xmlTag.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                                            Dim CData As XmlCDataSection = xmlTag.ChildNodes(0)
                                            mvarStyle.Caption = CData.Value
                                        End If

                                    Case "DataStyle"
                                        If xmlTag.ChildNodes Is Nothing Then
                                            mvarStyle.Style = ""
                                        ElseIf xmlTag.ChildNodes.Count <= 0 Then
                                            mvarStyle.Style = ""
                                        ElseIf xmlTag.ChildNodes(0).GetType() Is GetType(XmlCDataSection) Then
                                            Dim CData As XmlCDataSection = xmlTag.ChildNodes(0)
                                            mvarStyle.Style = CData.Value
                                        End If
                                End Select
                            Next xmlTag

                            ' A style is added only if QueryMeasureStyle.IsValid accepts the
                            ' unique name, caption and style gathered above.
                            If mvarStyle.IsValid Then mvarQueryMeasureStyles.Add(mvarStyle)
                        End If
                    End If
                Next xmlItem
            End If

            ' The result counts everything in the collection, including styles already there
            ' before this parse.
            Return mvarQueryMeasureStyles.Count > 0

        End Get
    End Property

#End Region
End Class

'   ==================================
