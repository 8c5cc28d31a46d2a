' Checks the XML root element of a static report panel, stores each recognised child element in
' its own field, and then appends defaults for a few optional elements. The method needs
' mvarItemRoot to be set before it is called. mvarIsValidDocument is cleared at the start and is
' set True only after the structural checks pass, the defaults are appended,
' ReadQueryConfiguration runs and QueryStaticReport.SaveDocument runs. Every exception is caught
' and discarded. The flag therefore keeps whatever value it had when the exception was thrown.
#Region "Imports"

Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml

Imports GarroTix.Common.ErrorInfo

Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Common.Definitions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports GarroTix.MiniGraph

#End Region


Partial Public Class QueryStaticReportPanel
    Inherits BaseObject


#Region "Name Spaces constants"


#End Region

#Region "Private - initialisation document"

    ''' <summary>
    ''' Each early Exit Sub leaves mvarIsValidDocument False, but fields already assigned by earlier
    ''' loop iterations keep their new values. The method never clears a field itself. A child
    ''' element missing from the document leaves its field at whatever value it held before the
    ''' call.
    ''' </summary>
    Private Sub InitialiseDocument()
        Try
            Dim _ChildNode As XmlElement, _NodeName As String
            ' The flag is cleared before any check, so every exit or caught exception before the
            ' end reports the document as invalid.
            mvarIsValidDocument = False

            If mvarItemRoot Is Nothing Then
                Exit Sub
            End If

            'Check root node name
            If Not (mvarItemRoot.Name = "QueryStaticReportPanel") Then
                Exit Sub
            End If

            'Check root node first attribute
            If mvarItemRoot.Attributes.Count <= 0 Then
                Exit Sub
            Else
                ' The check depends on position. A root written as <QueryStaticReportPanel Lag="2"
                ' name="Sales"> is rejected even though it has a name attribute, because its first
                ' attribute is Lag.
                If Not (mvarItemRoot.Attributes(0).Name.Equals("name")) Then
                    Exit Sub
                End If
            End If

            'Populate Name attribute
            mvarItemName = mvarItemRoot.Attributes("name").Value
            ' The name attribute is known to exist here because of the check above. A blank or
            ' whitespace-only value such as "  " trims to "" and rejects the document.
            If mvarItemName.Trim.Equals("") Then Exit Sub

            'get the main xml blocks
            If mvarItemRoot.ChildNodes.Count <= 0 Then
                ' ChildNodes also counts comment and text nodes. A root holding only a comment
                ' passes this test, but it fails later because the required elements are missing.
                Exit Sub
            Else
                ' Only element children are visited, so comment or text nodes among the
                ' children are skipped.
                For Each _ChildNode In mvarItemRoot.SelectNodes("*")
                    _NodeName = _ChildNode.Name
                    ' Names that match no case are ignored. If an element name appears twice, each
                    ' occurrence is assigned in turn, so the last one wins.
                    Select Case _NodeName
                        Case "ExtendedConfiguration"
                            mvarItemExtendedConfiguration = _ChildNode
                        Case "PanelDirection"
                            mvarItemPanelDirection = _ChildNode
                        Case "PanelLag"
                            mvarItemPanelLag = _ChildNode
                        Case "PanelType"
                            mvarItemPanelType = _ChildNode
                        ' A Server, datasourceinfo, Database or Cube element whose first attribute
                        ' is not name aborts the whole method, not just that element. For example,
                        ' <Cube id="1" name="Sales"/> makes the document invalid.
                        Case "Server"
                            If _ChildNode.Attributes.Count <= 0 Then
                                Exit Sub
                            Else
                                If Not (_ChildNode.Attributes(0).Name = "name") Then
                                    Exit Sub
                                Else
                                    mvarItemServer = _ChildNode
                                End If
                            End If
                        ' datasourceinfo is not among the required elements checked after the
                        ' loop. Even so, a malformed one still aborts here.
                        Case "datasourceinfo"
                            If _ChildNode.Attributes.Count <= 0 Then
                                Exit Sub
                            Else
                                If Not (_ChildNode.Attributes(0).Name = "name") Then
                                    Exit Sub
                                Else
                                    mvarItemDataSourceInfo = _ChildNode
                                End If
                            End If
                        Case "Database"
                            If _ChildNode.Attributes.Count <= 0 Then
                                Exit Sub
                            Else
                                If Not (_ChildNode.Attributes(0).Name = "name") Then
                                    Exit Sub
                                Else
                                    mvarItemDatabase = _ChildNode
                                End If
                            End If
                        Case "Cube"
                            If _ChildNode.Attributes.Count <= 0 Then
                                Exit Sub
                            Else
                                If Not (_ChildNode.Attributes(0).Name = "name") Then
                                    Exit Sub
                                Else
                                    mvarItemCube = _ChildNode
                                End If
                            End If
                        Case "PanelType"
                            mvarItemPanelType = _ChildNode
                        Case "MdxCommand"
                            ' The field is assigned before its content is checked. An empty
                            ' <MdxCommand/> leaves this field set but exits before the CDATA field
                            ' is filled.
                            mvarItemMdxCommand = _ChildNode
                            If mvarItemMdxCommand.ChildNodes Is Nothing Then
                                Exit Sub
                            Else
                                If mvarItemMdxCommand.ChildNodes.Count <= 0 Then
                                    Exit Sub
                                Else
                                    ' CType throws InvalidCastException if the first child is not
                                    ' a CDATA section, for example a text node, or preserved
                                    ' whitespace ahead of the CDATA. The outer Catch absorbs it
                                    ' and the document stays invalid.
                                    mvarItemMdxCommandCData = CType(mvarItemMdxCommand.ChildNodes(0), XmlCDataSection)
                                End If
                            End If
                        Case "FixedRowCount"
                            mvarItemFixedRowCount = _ChildNode
                        Case "Measure"
                            mvarItemMeasures = _ChildNode
                        Case "FixedColumnCount"
                            mvarItemFixedColumnCount = _ChildNode
                        Case "RowCount"
                            mvarItemRowCount = _ChildNode
                        Case "ColumnCount"
                            mvarItemColumnCount = _ChildNode
                        Case "MeasuresAxisPosition"
                            mvarItemMeasureAxisPosition = _ChildNode
                        Case "MeasureNotSpecified"
                            mvarItemMeasureNotSpecified = _ChildNode
                        ' The four query axis elements are required by the checks after the loop,
                        ' unlike the count and measure elements around them.
                        Case "QueryRowAxis"
                            mvarItemRowAxis = _ChildNode
                        Case "QueryColumnAxis"
                            mvarItemColumnAxis = _ChildNode
                        Case "QueryFilterAxis"
                            mvarItemFilterAxis = _ChildNode
                        Case "QueryDataAxis"
                            mvarItemDataAxis = _ChildNode
                        Case "QueryMeasureAxis"
                            mvarItemMeasureAxis = _ChildNode
                        Case "TableDisplayMode"
                            mvarItemTableDisplayMode = _ChildNode

                        ' These fields hold references to the nodes under mvarItemRoot, not
                        ' copies. Changes made through them alter the same elements in the loaded
                        ' document.
                        Case "TableResultsDisplay"
                            mvarItemTableResultsDisplay = _ChildNode
                        Case "TableRowHeaderStyle"
                            mvarItemQueryTableRowHeaderStyle = _ChildNode
                        Case "TableColumnHeaderStyle"
                            mvarItemQueryTableColumnHeaderStyle = _ChildNode
                        Case "TableExtraRowHeaderStyle"
                            mvarItemQueryTableExtraRowHeaderStyle = _ChildNode
                        Case "TableExtraColumnHeaderStyle"
                            mvarItemQueryTableExtraColumnHeaderStyle = _ChildNode
                        Case "DataStyle"
                            mvarItemQueryTableDataStyle = _ChildNode
                        Case "EmptyArea"
                            mvarItemQueryTableEmptyAreaStyle = _ChildNode
                        Case "QuerySumsRightStyle"
                            mvarItemQuerySumsRightStyle = _ChildNode
                        Case "QuerySumsBottomStyle"
                            mvarItemQuerySumsBottomStyle = _ChildNode
                        Case "QuerySumsRightBottomStyle"
                            mvarItemQuerySumsRightBottomStyle = _ChildNode
                        Case "QueryPercentInSetRightStyle"
                            mvarItemQueryPercentInSetRightStyle = _ChildNode
                        Case "QueryPercentInSetBottomStyle"
                            mvarItemQueryPercentInSetBottomStyle = _ChildNode
                        Case "QueryPercentInSetRightBottomStyle"
                            mvarItemQueryPercentInSetRightBottomStyle = _ChildNode
                        Case "QueryPercentInSeriesRightStyle"
                            mvarItemQueryPercentInSeriesRightStyle = _ChildNode
                        Case "QueryPercentInSeriesBottomStyle"
                            mvarItemQueryPercentInSeriesBottomStyle = _ChildNode
                        Case "QueryPercentInSeriesRightBottomStyle"
                            mvarItemQueryPercentInSeriesRightBottomStyle = _ChildNode
                        Case "QueryMaxStyle"
                            mvarItemQueryMaxStyle = _ChildNode
                        Case "QueryMinStyle"
                            mvarItemQueryMinStyle = _ChildNode
                        Case "QueryAverageRightStyle"
                            mvarItemQueryAverageRightStyle = _ChildNode
                        Case "QueryAverageBottomStyle"
                            mvarItemQueryAverageBottomStyle = _ChildNode
                        Case "QueryAverageRightBottomStyle"
                            mvarItemQueryAverageRightBottomStyle = _ChildNode
                        Case "QueryRankRightStyle"
                            mvarItemQueryRankRightStyle = _ChildNode
                        Case "QueryRankBottomStyle"
                            mvarItemQueryRankBottomStyle = _ChildNode
                        Case "QueryRankRightBottomStyle"
                            mvarItemQueryRankRightBottomStyle = _ChildNode
                        Case "QueryDifferenceRightStyle"
                            mvarItemQueryDifferenceRightStyle = _ChildNode
                        Case "QueryDifferenceBottomStyle"
                            mvarItemQueryDifferenceBottomStyle = _ChildNode
                        Case "QueryDifferenceRightBottomStyle"
                            mvarItemQueryDifferenceRightBottomStyle = _ChildNode
                        Case "QuerySubtotalStyle"
                            mvarItemQuerySubtotalStyle = _ChildNode
                        Case "TableRowHeaderLength"
                            mvarItemQueryTableRowHeaderLength = _ChildNode
                        Case "TableColumnHeaderLength"
                            mvarItemQueryTableColumnHeaderLength = _ChildNode
                        ' The graph options are captured without any attribute checks, so a graph
                        ' element with no attributes is still accepted here.
                        Case "Show2DGraph"
                            mvarItemShow2DGraph = _ChildNode
                        Case "GraphType"
                            mvarItemGraphType = _ChildNode
                        Case "GraphShowLegend"
                            mvarShowLegend = _ChildNode
                        Case "GraphShowLabels"
                            mvarShowLabels = _ChildNode
                        Case "GraphShowLabelsX"
                            mvarShowLabelsX = _ChildNode
                        Case "GraphShowLabelsY"
                            mvarShowLabelsY = _ChildNode
                        Case "GraphShowInverted"
                            mvarShowInverted = _ChildNode
                        Case "GraphShowOutline"
                            mvarShowOutline = _ChildNode
                        Case "GraphShowStacked"
                            mvarShowStacked = _ChildNode
                        Case "GraphDrawGradient"
                            mvarDrawGradient = _ChildNode
                        Case "GraphDrawHatched"
                            mvarDrawHatched = _ChildNode
                        Case "GraphGridLinesAxisX"
                            mvarGridLinesAxisX = _ChildNode
                        Case "GraphGridLinesAxisY"
                            mvarGridLinesAxisY = _ChildNode
                        Case "GraphAxisXReversed"
                            mvarAxisXReversed = _ChildNode
                        Case "GraphAxisXVisible"
                            mvarAxisXVisible = _ChildNode
                        Case "GraphAxisYReversed"
                            mvarAxisYReversed = _ChildNode
                        Case "GraphAxisYVisible"
                            mvarAxisYVisible = _ChildNode
                        Case "GraphShow3D"
                            mvarShow3D = _ChildNode
                        Case "GraphShow3DDepth"
                            mvarShow3DDepth = _ChildNode
                        Case "GraphShow3DElevation"
                            mvarShow3DElevation = _ChildNode
                        Case "GraphShow3DRotation"
                            mvarShow3DRotation = _ChildNode
                        Case "GraphShow3DShading"
                            mvarShow3DShading = _ChildNode
                        Case "GraphClusterOverlap"
                            mvarClusterOverlap = _ChildNode
                        Case "GraphClusterWidth"
                            mvarClusterWidth = _ChildNode
                        Case "GraphOffset"
                            mvarOffset = _ChildNode
                        Case "GraphLastMeasure"
                            mvarLastMeasure = _ChildNode
                        Case "GraphSchemaName"
                            mvarSchemaName = _ChildNode

                        ' The tag name comes from the class name of CPGraph2DSetting. Renaming
                        ' that class changes which element this case recognises.
                        Case GetType(CPGraph2DSetting).Name
                            mvarItemCPGraph2DSetting = _ChildNode

                        Case "QueryExceptionsStyles"
                            mvarItemQueryExceptionsStyle = _ChildNode

                        Case "Comments"
                            mvarItemComments = _ChildNode
                        ' This tag name comes from the ELEMENT_KPI_AXIS constant rather than a
                        ' literal. Changing the constant changes the accepted element.
                        Case ELEMENT_KPI_AXIS
                            mvarItemKPIAxis = _ChildNode

                        Case "QueryMeasuresStyles"
                            mvarItemQueryMeasuresStyle = _ChildNode

                        Case "QueryMembersStyles"
                            mvarItemQueryMembersStyle = _ChildNode

                        Case "TableStyleType"
                            mvarItemQueryStyleType_Table = _ChildNode

                        Case "GraphStyleType"
                            mvarItemQueryStyleType_Graph = _ChildNode

                    End Select
                Next
            End If


            ' The required elements are Server, Database, Cube, MdxCommand with its CDATA, and the
            ' row, column, filter and data axes. They are checked only after the loop, so the
            ' order of the children does not matter. If any is missing, no defaults are appended
            ' and nothing is saved.
            If mvarItemServer Is Nothing Then
                Exit Sub
            End If
            If mvarItemDatabase Is Nothing Then
                Exit Sub
            End If
            If mvarItemCube Is Nothing Then
                Exit Sub
            End If

            If mvarItemMdxCommand Is Nothing Then
                Exit Sub
            End If

            ' This catches an MdxCommand element that appears in the document but whose CDATA
            ' content was never read.
            If mvarItemMdxCommandCData Is Nothing Then
                Exit Sub
            End If

            If mvarItemRowAxis Is Nothing Then
                Exit Sub
            End If
            If mvarItemColumnAxis Is Nothing Then
                Exit Sub
            End If
            If mvarItemFilterAxis Is Nothing Then
                Exit Sub
            End If
            If mvarItemDataAxis Is Nothing Then
                Exit Sub
            End If

            If mvarItemMeasureNotSpecified Is Nothing Then
                ' The element is created by QueryStaticReport.QueryDocument, so mvarItemRoot must
                ' belong to that same document. Otherwise AppendChild throws ArgumentException,
                ' the Catch absorbs it, and the document stays invalid.
                mvarItemMeasureNotSpecified = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MeasureNotSpecified")
                ' XmlConvert.ToString(True) writes the lowercase "true", the form XmlConvert reads
                ' back as a Boolean.
                mvarItemMeasureNotSpecified.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarItemMeasureNotSpecified)
            End If

            If mvarItemMeasureAxisPosition Is Nothing Then
                ' Default the Measure in the Column Axis
                mvarItemMeasureAxisPosition = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("MeasuresAxisPosition")
                mvarItemMeasureAxisPosition.SetAttribute("value", "0")
                ' The default is appended after all existing children, so it does not disturb the
                ' order of elements already in the document.
                mvarItemRoot.AppendChild(mvarItemMeasureAxisPosition)
            End If

            If mvarItemMeasures Is Nothing Then
                ' The default Measure element carries an empty value attribute rather than leaving
                ' the attribute out.
                mvarItemMeasures = CType(QueryStaticReport.QueryDocument, XmlDocument).CreateElement("Measure")
                mvarItemMeasures.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarItemMeasures)
            End If

            ''gets the main options for the report
            ReadQueryConfiguration()

            ' Runs after the three defaults above, so ReadQueryConfiguration always finds those
            ' elements present. The save happens even when no default was added. If either call
            ' throws, the flag stays False.
            QueryStaticReport.SaveDocument()

            ' The flag is set before the Lag handling below. An exception there is swallowed and
            ' still leaves the document marked valid.
            mvarIsValidDocument = True
            'Code Legacy
            If mvarItemRoot.Attributes.Count = 2 Then
                ' With exactly two root attributes, the current mvarLag is written as a third
                ' attribute named Lag. This happens after SaveDocument, so that save does not
                ' include the new attribute. With only the name attribute, neither branch runs.
                mvarItemRoot.SetAttribute("Lag", mvarLag.ToString)
            ElseIf mvarItemRoot.Attributes.Count > 2 Then
                ' Lag is read only when it sits at the third position. For example, Lag="3" sets
                ' mvarLag to 3, while an empty value keeps the current mvarLag. A non-integer
                ' value makes XmlConvert.ToInt32 throw FormatException, which the Catch swallows.
                If mvarItemRoot.Attributes(2).Name.Equals("Lag") Then
                    If mvarItemRoot.Attributes("Lag").Value <> "" Then mvarLag = XmlConvert.ToInt32(mvarItemRoot.Attributes("Lag").Value)
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub


#End Region

#Region "Indexers"


#End Region

#Region "Members - Constructors"

#End Region

#Region "Members - Properties Default"

#End Region

#Region "Members - Properties ReadOnly (Insert Variable between #Region and #End Region )"

#End Region

#Region "Members - Properties WriteOnly (Insert Variable between #Region and #End Region )"

#End Region

#Region "Members - Properties ReadWrite (Insert Variable between #Region and #End Region )"

#End Region

#Region "Members - Methods Public (Insert Function between #Region and #End Region )"

#End Region

#Region "Members - Methods Friend (Insert Function between #Region and #End Region )"

#End Region

#Region "Members - Methods Overridable (Insert Function between #Region and #End Region )"

#End Region

#Region "Members - Methods Shared (Insert Function between #Region and #End Region )"


#End Region

#Region "Events Declaration"

#End Region

#Region "Members - Class Protected Variables"

#End Region

#Region "Members - Class Private Variables"
#End Region

#Region "Members - Class Private Constants"

#End Region

#Region "Members - Class Shared Variables"

#End Region

#Region "Members - Properties specific part"


#End Region




End Class

#Region "Enumerations"

#End Region

#Region "Delegates"

#End Region
