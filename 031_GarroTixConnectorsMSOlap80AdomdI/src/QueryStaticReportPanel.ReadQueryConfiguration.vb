' Makes sure the panel's query XML has an element for each display, style, graph and chart setting
' handled here. A missing element is created with a default value and kept in its field. Every
' element comes from QueryStaticReport.QueryDocument and is appended under mvarItemRoot, and a
' field left Nothing is read as a missing setting. Simple values go in a "value" attribute, styles
' and text in a CDATA child, and lists in empty container elements. The last step reads several of
' the graph settings made earlier back through the panel's properties and applies them to a chart
' setting copied from the client default, so it relies on every earlier step having run first.
Imports System.Xml

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Orion.Utility
Imports GarroTix.Orion.Schema
Imports GarroTix.Orion.Structure

#Region " QueryStaticReport - Partial Class (Query) "
Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle

#Region " PRIVATE METHODS - CONFIGURATION READING "
    ''' <summary>
    ''' Gives every setting that is still Nothing a new element under mvarItemRoot with a
    ''' default value. Elements that already exist are kept as they are, so running the method
    ''' again adds no duplicates. Each check stands alone, but an exception ends the whole
    ''' sequence in the catch. Every later field then stays Nothing, while the elements added
    ''' before it stay in the document.
    ''' </summary>
    Private Sub ReadQueryConfiguration()
        ' Everything below needs mvarItemRoot and QueryStaticReport.QueryDocument to be set before
        ' the call. Each step assigns its field before calling AppendChild. If the append throws,
        ' that field is already non-Nothing even though its element never joined mvarItemRoot, and
        ' a later run skips it because only the field is checked.
        Try
            ' A step runs or is skipped only by its field, never by a search of mvarItemRoot. An
            ' element already in the XML counts as present only if it has been put into the
            ' matching field before this call.
            If mvarItemExtendedConfiguration Is Nothing Then
                ' This element and all the others here are created by
                ' QueryStaticReport.QueryDocument. AppendChild throws when a node belongs to a
                ' different document than mvarItemRoot, and the catch would then skip every
                ' later step.
                mvarItemExtendedConfiguration = QueryStaticReport.QueryDocument.CreateElement("ExtendedConfiguration")
                ' New elements are appended at the end of mvarItemRoot. In a document that
                ' already holds some entries, the added ones follow the existing ones instead
                ' of keeping the order used here.
                mvarItemRoot.AppendChild(mvarItemExtendedConfiguration)
                ' An existing varExtendedConfiguration is kept and written out. A new
                ' GenericConfiguration is made only when none is set.
                If varExtendedConfiguration Is Nothing Then
                    ' The new object is stored in varExtendedConfiguration itself, so the panel
                    ' keeps the same configuration whose serialized form goes into the element.
                    varExtendedConfiguration = New Orion.Configuration.GenericConfiguration
                End If
                Dim strXML As String
                ' Serialization runs after the element has been appended. If ObjectToBase64
                ' throws, the element stays in mvarItemRoot with no content, and the catch skips
                ' every later step.
                strXML = Orion.Poly.ObjectToBase64(varExtendedConfiguration)
                ' Assigning InnerXml parses the string, so the element gets a CDATA child
                ' holding the serialized configuration. A "]]>" inside strXML would end the
                ' section early, and the parse would fail.
                mvarItemExtendedConfiguration.InnerXml = String.Format("<![CDATA[{0}]]>", strXML)
            End If
            ' Display settings keep their value in a "value" attribute with no child nodes, so a
            ' new document gets <TableDisplayMode value="GraphColumns" />.
            If mvarItemTableDisplayMode Is Nothing Then
                mvarItemTableDisplayMode = QueryStaticReport.QueryDocument.CreateElement("TableDisplayMode")
                ' Enum values are written by name, not number. Renaming GraphColumns or Cells
                ' changes what new documents contain, while older documents keep the old name.
                mvarItemTableDisplayMode.SetAttribute("value", QueryContext.DisplayModeEnum.GraphColumns.ToString())
                ' Here the attribute is set before the element is appended, while the style steps
                ' below append first and add the child afterwards. Both orders give the same tree,
                ' because the element is built in QueryDocument's memory either way.
                mvarItemRoot.AppendChild(mvarItemTableDisplayMode)
            End If
            If mvarItemTableResultsDisplay Is Nothing Then
                mvarItemTableResultsDisplay = QueryStaticReport.QueryDocument.CreateElement("TableResultsDisplay")
                ' The default result mode is Cells, also stored by name.
                mvarItemTableResultsDisplay.SetAttribute("value", QueryContext.GridResultsModeEnum.Cells.ToString())
                ' A new document gets <TableResultsDisplay value="Cells" /> right after the
                ' display mode element, when mvarItemRoot started empty.
                mvarItemRoot.AppendChild(mvarItemTableResultsDisplay)
            End If

            ' The header styles, plus the extra row and column header styles, each end up as a tag
            ' holding one empty section, for example
            ' <TableRowHeaderStyle><![CDATA[]]></TableRowHeaderStyle>.
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                mvarItemQueryTableRowHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                ' Each style element starts with one empty CDATA child, so an unset style is
                ' held as an empty section rather than as no child node.
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                ' varCData is declared inside each If block, so its scope ends with that block and
                ' the same name can be declared again in the next one. Each section is a new node,
                ' and no section is shared between two elements.
                mvarItemQueryTableRowHeaderStyle.AppendChild(varCData)
            End If
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableColumnHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryTableColumnHeaderStyle.AppendChild(varCData)
            End If
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraRowHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(varCData)
            End If
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                mvarItemQueryTableExtraColumnHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(varCData)
            End If
            ' The tag written here is "DataStyle" and the empty-area step writes "EmptyArea".
            ' Neither is built from its field name, so code that looks these nodes up must use the
            ' tags as written.
            If mvarItemQueryTableDataStyle Is Nothing Then
                mvarItemQueryTableDataStyle = QueryStaticReport.QueryDocument.CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryTableDataStyle.AppendChild(varCData)
            End If
            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                mvarItemQueryTableEmptyAreaStyle = QueryStaticReport.QueryDocument.CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryTableEmptyAreaStyle.AppendChild(varCData)
            End If

            ' Totals, percentage, max, min, average, rank, difference and subtotal styles
            ' follow the same pattern. Each gets one element with one empty CDATA child,
            ' covering the right, bottom and corner positions where these exist.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                ' From totals through subtotal, each tag is its field name without the mvarItem
                ' prefix. For example, mvarItemQuerySumsRightStyle writes QuerySumsRightStyle.
                mvarItemQuerySumsRightStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQuerySumsRightStyle.AppendChild(varCData)
            End If
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                mvarItemQuerySumsBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQuerySumsBottomStyle.AppendChild(varCData)
            End If
            ' RightBottom is the third member of each triplet. Sums, PercentInSet,
            ' PercentInSeries, Average, Rank and Difference each have Right, Bottom and
            ' RightBottom elements, which gives eighteen elements.
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                mvarItemQuerySumsRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQuerySumsRightBottomStyle.AppendChild(varCData)
            End If

            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                mvarItemQueryPercentInSetRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSetRightStyle.AppendChild(varCData)
            End If
            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSetBottomStyle.AppendChild(varCData)
            End If
            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSetRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(varCData)
            End If

            ' PercentInSet and PercentInSeries are separate triplets with their own tags, so the
            ' two percentages are styled independently at all three positions.
            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(varCData)
            End If
            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(varCData)
            End If
            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                mvarItemQueryPercentInSeriesRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(varCData)
            End If

            ' Max and Min each get a single element, with no Right, Bottom or RightBottom split.
            If mvarItemQueryMaxStyle Is Nothing Then
                mvarItemQueryMaxStyle = QueryStaticReport.QueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryMaxStyle.AppendChild(varCData)
            End If
            If mvarItemQueryMinStyle Is Nothing Then
                mvarItemQueryMinStyle = QueryStaticReport.QueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryMinStyle.AppendChild(varCData)
            End If

            If mvarItemQueryAverageRightStyle Is Nothing Then
                mvarItemQueryAverageRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryAverageRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryAverageRightStyle.AppendChild(varCData)
            End If
            If mvarItemQueryAverageBottomStyle Is Nothing Then
                mvarItemQueryAverageBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryAverageBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryAverageBottomStyle.AppendChild(varCData)
            End If
            If mvarItemQueryAverageRightBottomStyle Is Nothing Then
                mvarItemQueryAverageRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryAverageRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryAverageRightBottomStyle.AppendChild(varCData)
            End If

            If mvarItemQueryRankRightStyle Is Nothing Then
                mvarItemQueryRankRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryRankRightStyle.AppendChild(varCData)
            End If
            If mvarItemQueryRankBottomStyle Is Nothing Then
                mvarItemQueryRankBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryRankBottomStyle.AppendChild(varCData)
            End If
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                mvarItemQueryRankRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryRankRightBottomStyle.AppendChild(varCData)
            End If

            ' Difference is the last of the six triplets, and its RightBottom element completes
            ' the eighteen.
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                mvarItemQueryDifferenceRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryDifferenceRightStyle.AppendChild(varCData)
            End If
            If mvarItemQueryDifferenceBottomStyle Is Nothing Then
                mvarItemQueryDifferenceBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryDifferenceBottomStyle.AppendChild(varCData)
            End If
            If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
                mvarItemQueryDifferenceRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryDifferenceRightBottomStyle.AppendChild(varCData)
            End If

            ' Subtotal is also a single element. This stretch therefore adds twenty-one elements:
            ' eighteen from the triplets plus Max, Min and Subtotal.
            If mvarItemQuerySubtotalStyle Is Nothing Then
                mvarItemQuerySubtotalStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySubtotalStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQuerySubtotalStyle.AppendChild(varCData)
            End If

            ' The graph and table style types also start as empty CDATA sections, not as
            ' attributes.
            If mvarItemQueryStyleType_Graph Is Nothing Then
                ' The tags GraphStyleType and TableStyleType put the kind first, while the fields
                ' put it after an underscore, so tag and field do not match word for word.
                mvarItemQueryStyleType_Graph = QueryStaticReport.QueryDocument.CreateElement("GraphStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Graph)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryStyleType_Graph.AppendChild(varCData)
            End If
            If mvarItemQueryStyleType_Table Is Nothing Then
                mvarItemQueryStyleType_Table = QueryStaticReport.QueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemQueryStyleType_Table.AppendChild(varCData)
            End If

            ' Header lengths default to "0" in the value attribute.
            If mvarItemQueryTableRowHeaderLength Is Nothing Then
                ' A new document gets <TableRowHeaderLength value="0" />, and the column header
                ' length below gets the same value under its own tag.
                mvarItemQueryTableRowHeaderLength = QueryStaticReport.QueryDocument.CreateElement("TableRowHeaderLength")
                mvarItemQueryTableRowHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderLength)
            End If

            ' The two header lengths are independent elements, so one can change without the
            ' other.
            If mvarItemQueryTableColumnHeaderLength Is Nothing Then
                mvarItemQueryTableColumnHeaderLength = QueryStaticReport.QueryDocument.CreateElement("TableColumnHeaderLength")
                mvarItemQueryTableColumnHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderLength)
            End If

            ' GraphType, like the boolean and numeric graph settings after it, is stored in a
            ' value attribute rather than in a CDATA child.
            If mvarItemGraphType Is Nothing Then
                mvarItemGraphType = QueryStaticReport.QueryDocument.CreateElement("GraphType")
                ' Numeric defaults are stored as fixed strings in the value attribute. Nothing
                ' here checks them against the chart types or ranges they stand for.
                mvarItemGraphType.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarItemGraphType)
            End If
            ' Of the graph settings made from here down to the offset step, the chart step at the
            ' end reads back only the axis, grid line, 3D and legend settings. Type, labels,
            ' inverted, outline, stacked, gradient, hatched, cluster and offset are written here
            ' and not used again in this method.
            If mvarShowLegend Is Nothing Then
                mvarShowLegend = QueryStaticReport.QueryDocument.CreateElement("GraphShowLegend")
                ' XmlConvert.ToString writes "false" and "true" in lower case, whereas
                ' Boolean.ToString gives "False" and "True". Values read back must accept the
                ' lower-case form.
                mvarShowLegend.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowLegend)
            End If
            If mvarShowLabels Is Nothing Then
                mvarShowLabels = QueryStaticReport.QueryDocument.CreateElement("GraphShowLabels")
                mvarShowLabels.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowLabels)
            End If
            ' Label defaults differ: GraphShowLabels is false, while GraphShowLabelsX and
            ' GraphShowLabelsY are true. A new document therefore has <GraphShowLabels
            ' value="false" /> beside <GraphShowLabelsX value="true" />.
            If mvarShowLabelsX Is Nothing Then
                mvarShowLabelsX = QueryStaticReport.QueryDocument.CreateElement("GraphShowLabelsX")
                mvarShowLabelsX.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowLabelsX)
            End If
            If mvarShowLabelsY Is Nothing Then
                mvarShowLabelsY = QueryStaticReport.QueryDocument.CreateElement("GraphShowLabelsY")
                mvarShowLabelsY.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowLabelsY)
            End If
            If mvarShowInverted Is Nothing Then
                mvarShowInverted = QueryStaticReport.QueryDocument.CreateElement("GraphShowInverted")
                mvarShowInverted.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowInverted)
            End If
            ' Outline and stacked default to true, while inverted, gradient and hatched default to
            ' false.
            If mvarShowOutline Is Nothing Then
                mvarShowOutline = QueryStaticReport.QueryDocument.CreateElement("GraphShowOutline")
                mvarShowOutline.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowOutline)
            End If
            If mvarShowStacked Is Nothing Then
                mvarShowStacked = QueryStaticReport.QueryDocument.CreateElement("GraphShowStacked")
                mvarShowStacked.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowStacked)
            End If
            If mvarDrawGradient Is Nothing Then
                mvarDrawGradient = QueryStaticReport.QueryDocument.CreateElement("GraphDrawGradient")
                mvarDrawGradient.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDrawGradient)
            End If
            If mvarDrawHatched Is Nothing Then
                mvarDrawHatched = QueryStaticReport.QueryDocument.CreateElement("GraphDrawHatched")
                mvarDrawHatched.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDrawHatched)
            End If
            ' The X and Y grid line settings default to true. The chart step copies each one into
            ' both GridMajor and GridMinor of the matching axis.
            If mvarGridLinesAxisX Is Nothing Then
                mvarGridLinesAxisX = QueryStaticReport.QueryDocument.CreateElement("GraphGridLinesAxisX")
                mvarGridLinesAxisX.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarGridLinesAxisX)
            End If
            If mvarGridLinesAxisY Is Nothing Then
                mvarGridLinesAxisY = QueryStaticReport.QueryDocument.CreateElement("GraphGridLinesAxisY")
                mvarGridLinesAxisY.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarGridLinesAxisY)
            End If
            ' Each axis gets a reversed flag that defaults to false and a visible flag that
            ' defaults to true. With both freshly created, the chart step gives each axis Visible
            ' True and Reversed False.
            If mvarAxisXReversed Is Nothing Then
                mvarAxisXReversed = QueryStaticReport.QueryDocument.CreateElement("GraphAxisXReversed")
                mvarAxisXReversed.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarAxisXReversed)
            End If
            If mvarAxisXVisible Is Nothing Then
                mvarAxisXVisible = QueryStaticReport.QueryDocument.CreateElement("GraphAxisXVisible")
                mvarAxisXVisible.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarAxisXVisible)
            End If
            If mvarAxisYReversed Is Nothing Then
                mvarAxisYReversed = QueryStaticReport.QueryDocument.CreateElement("GraphAxisYReversed")
                mvarAxisYReversed.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarAxisYReversed)
            End If
            If mvarAxisYVisible Is Nothing Then
                mvarAxisYVisible = QueryStaticReport.QueryDocument.CreateElement("GraphAxisYVisible")
                mvarAxisYVisible.SetAttribute("value", XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarAxisYVisible)
            End If
            ' Show3D is the switch, and the depth, elevation, rotation and shading steps after it
            ' hold its parameters. All five are written even though the switch defaults to false.
            If mvarShow3D Is Nothing Then
                mvarShow3D = QueryStaticReport.QueryDocument.CreateElement("GraphShow3D")
                mvarShow3D.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShow3D)
            End If
            ' Depth, elevation and rotation all default to "10". These are the values copied
            ' into the 3D view of a new chart setting below.
            If mvarShow3DDepth Is Nothing Then
                mvarShow3DDepth = QueryStaticReport.QueryDocument.CreateElement("GraphShow3DDepth")
                mvarShow3DDepth.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DDepth)
            End If
            If mvarShow3DElevation Is Nothing Then
                mvarShow3DElevation = QueryStaticReport.QueryDocument.CreateElement("GraphShow3DElevation")
                mvarShow3DElevation.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DElevation)
            End If
            If mvarShow3DRotation Is Nothing Then
                mvarShow3DRotation = QueryStaticReport.QueryDocument.CreateElement("GraphShow3DRotation")
                mvarShow3DRotation.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DRotation)
            End If
            ' Shading defaults to "2", unlike the "10" used for the other three 3D values.
            If mvarShow3DShading Is Nothing Then
                mvarShow3DShading = QueryStaticReport.QueryDocument.CreateElement("GraphShow3DShading")
                mvarShow3DShading.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarShow3DShading)
            End If
            ' A new document gets <GraphClusterOverlap value="0" /> and, from the next step,
            ' <GraphClusterWidth value="2" />.
            If mvarClusterOverlap Is Nothing Then
                mvarClusterOverlap = QueryStaticReport.QueryDocument.CreateElement("GraphClusterOverlap")
                mvarClusterOverlap.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarClusterOverlap)
            End If
            If mvarClusterWidth Is Nothing Then
                mvarClusterWidth = QueryStaticReport.QueryDocument.CreateElement("GraphClusterWidth")
                mvarClusterWidth.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarClusterWidth)
            End If
            ' GraphOffset is the last graph value kept in an attribute before the panel settings,
            ' and a new document gets <GraphOffset value="25" />.
            If mvarOffset Is Nothing Then
                mvarOffset = QueryStaticReport.QueryDocument.CreateElement("GraphOffset")
                mvarOffset.SetAttribute("value", "25")
                mvarItemRoot.AppendChild(mvarOffset)
            End If

            ' The panel direction is stored by enum name and defaults to Vertical.
            If mvarItemPanelDirection Is Nothing Then
                mvarItemPanelDirection = QueryStaticReport.QueryDocument.CreateElement("PanelDirection")
                ' NameOf is evaluated at compile time, while the display mode steps above call
                ' ToString at run time. Both write the member name, so the result is
                ' <PanelDirection value="Vertical" />.
                mvarItemPanelDirection.SetAttribute("value", NameOf(QueryDocumentDirection.Vertical))
                mvarItemRoot.AppendChild(mvarItemPanelDirection)
            End If
            If mvarItemPanelLag Is Nothing Then
                mvarItemPanelLag = QueryStaticReport.QueryDocument.CreateElement("PanelLag")
                ' XmlConvert.ToString(0) gives "0", the same text written literally for the
                ' other numeric defaults.
                mvarItemPanelLag.SetAttribute("value", XmlConvert.ToString(0))
                mvarItemRoot.AppendChild(mvarItemPanelLag)
            End If
            ' The last measure starts as an empty CDATA section.
            If mvarLastMeasure Is Nothing Then
                ' The last measure is held as section text rather than as an attribute, so a new
                ' document gets <GraphLastMeasure><![CDATA[]]></GraphLastMeasure>.
                mvarLastMeasure = QueryStaticReport.QueryDocument.CreateElement("GraphLastMeasure")
                mvarItemRoot.AppendChild(mvarLastMeasure)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarLastMeasure.AppendChild(varCData)
            End If
            If mvarSchemaName Is Nothing Then
                ' The schema name uses the same CDATA form as the last measure. It is the only
                ' section made with CreateCDataSection that starts with text in it.
                mvarSchemaName = QueryStaticReport.QueryDocument.CreateElement("GraphSchemaName")
                mvarItemRoot.AppendChild(mvarSchemaName)
                ' The colour scheme name defaults to "Red Sky". This step comes before the
                ' chart setting step, which looks up its colours with
                ' GetColorSchema(Me.SchemaName). If that lookup returns Nothing, the chart
                ' setting keeps the colours copied from the client default.
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("Red Sky")
                mvarSchemaName.AppendChild(varCData)
            End If
            If mvarItemShow2DGraph Is Nothing Then
                ' Show2DGraph defaults to false. The chart step below does not read it, and builds
                ' the chart setting either way.
                mvarItemShow2DGraph = QueryStaticReport.QueryDocument.CreateElement("Show2DGraph")
                mvarItemShow2DGraph.SetAttribute("value", XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemShow2DGraph)
            End If
            ' These three are plain containers with no CDATA child, unlike the style elements.
            ' They start with no entries.
            If mvarItemQueryExceptionsStyle Is Nothing Then
                ' These tags are plural (QueryExceptionsStyles, QueryMeasuresStyles and
                ' QueryMembersStyles), while the fields end in Style, so code that finds these
                ' nodes by tag must use the plural.
                mvarItemQueryExceptionsStyle = QueryStaticReport.QueryDocument.CreateElement("QueryExceptionsStyles")
                mvarItemRoot.AppendChild(mvarItemQueryExceptionsStyle)
            End If
            If mvarItemQueryMeasuresStyle Is Nothing Then
                mvarItemQueryMeasuresStyle = QueryStaticReport.QueryDocument.CreateElement("QueryMeasuresStyles")
                mvarItemRoot.AppendChild(mvarItemQueryMeasuresStyle)
            End If
            If mvarItemQueryMembersStyle Is Nothing Then
                mvarItemQueryMembersStyle = QueryStaticReport.QueryDocument.CreateElement("QueryMembersStyles")
                mvarItemRoot.AppendChild(mvarItemQueryMembersStyle)
            End If

            ' Comments start as an empty CDATA section, like the style elements.
            If mvarItemComments Is Nothing Then
                ' A new document gets <Comments><![CDATA[]]></Comments>, so comment text starts
                ' out empty rather than missing.
                mvarItemComments = QueryStaticReport.QueryDocument.CreateElement("Comments")
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim varCData As XmlCDataSection = QueryStaticReport.QueryDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(varCData)
            End If

            ' The element is named "Measure" and starts with no content and no CDATA child.
            If mvarItemMeasures Is Nothing Then
                ' When mvarItemRoot started empty, this element lands after Comments and just
                ' before the chart setting element, which makes it the second-to-last child.
                mvarItemMeasures = QueryStaticReport.QueryDocument.CreateElement("Measure")
                mvarItemRoot.AppendChild(mvarItemMeasures)
            End If


            ' This step must stay after the graph elements above, because it reads the axis,
            ' grid, 3D, legend and schema settings those steps just ensured. It runs only when
            ' the chart setting element is created, so an existing chart setting is never
            ' recoloured here.
            If mvarItemCPGraph2DSetting Is Nothing Then
                ' The element name comes from the type name, so renaming CPGraph2DSetting
                ' changes the tag written to new documents.
                mvarItemCPGraph2DSetting = QueryStaticReport.QueryDocument.CreateElement(GetType(CPGraph2DSetting).Name)
                ' The element is appended before it gets any content, so it stays in mvarItemRoot
                ' even when there is no client default or the copy below fails. With Me.Client
                ' Nothing, the element stays empty, and the adjustments still run if
                ' Me.CPGraph2DSetting returns an object.
                mvarItemRoot.AppendChild(mvarItemCPGraph2DSetting)
                ' Without a client or a client default, the element is left with no content.
                If Me.Client IsNot Nothing AndAlso Me.Client.DefaultCPGraph2DSetting IsNot Nothing Then
                    ' Setting InnerXml parses the client default's text into child nodes of the
                    ' new element. If that text does not parse, the exception reaches the catch
                    ' before SaveCPGraph2DSetting is set to False, so the flag keeps the value it
                    ' had before this call.
                    mvarItemCPGraph2DSetting.InnerXml = Me.Client.DefaultCPGraph2DSetting.GetInnerXML()
                End If

                ' The flag is cleared while the copied defaults are adjusted and set again
                ' only at the end. If any adjustment throws, the catch leaves
                ' SaveCPGraph2DSetting at False.
                SaveCPGraph2DSetting = False
                ' When Me.CPGraph2DSetting returns Nothing, no adjustment is made, but the
                ' flag is still set back to True.
                If Me.CPGraph2DSetting IsNot Nothing Then
                    ' GetColorSchema is called once, and its result is reused for all six coloured
                    ' areas: chart, chart area, plot area, footer, header and legend. Only the
                    ' colour assignments check varColorSchema, so the axis, 3D and legend settings
                    ' are applied whether or not a scheme was found.
                    Dim varColorSchema As QueryGraphColorSchema = GetColorSchema(Me.SchemaName)
                    ' The plot area takes PlotAreaColor, while the chart, chart area, header,
                    ' footer and legend all take BackgroundColor.
                        ' Background Color
                        If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DChart IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle IsNot Nothing Then
                            ' BackColor1 and BackColor2 get the same scheme colour, here and
                            ' in every area below.
                            Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor1 = varColorSchema.BackgroundColor
                            Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor2 = varColorSchema.BackgroundColor
                        End If

                        If Me.CPGraph2DSetting.CPGraph2DChartArea IsNot Nothing Then
                            If Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX IsNot Nothing Then
                                ' With freshly created panel defaults, the X axis gets Visible
                                ' True and Reversed False, and GridLinesAxisX being true turns on
                                ' both grid levels.
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Visible = Me.AxisXVisible
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Reversed = Me.AxisXReversed
                                ' GridMajor and GridMinor share one setting, so major and
                                ' minor lines on an axis are switched on or off together here.
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMajor = Me.GridLinesAxisX
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMinor = Me.GridLinesAxisX
                            End If
                            ' The Y axis step repeats the X axis step with the Y settings. A
                            ' missing X axis object does not stop the Y axis from being set.
                            If Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY IsNot Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Visible = Me.AxisYVisible
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Reversed = Me.AxisYReversed
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMajor = Me.GridLinesAxisY
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMinor = Me.GridLinesAxisY
                            End If
                            ' The chart area's own style takes BackgroundColor, the same colour as
                            ' the whole chart, so both show one colour when a scheme is found.
                            If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle IsNot Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor1 = varColorSchema.BackgroundColor
                                Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor2 = varColorSchema.BackgroundColor
                            End If
                        End If
                        If Me.CPGraph2DSetting.CPGraph2DPlotArea IsNot Nothing Then
                            ' A missing View3D object skips only the 3D values, and the plot area
                            ' colours below are still set.
                            If Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D IsNot Nothing Then
                                ' The 3D values come from the panel's own settings. When those
                                ' were just created above, 3D is off, depth, elevation and
                                ' rotation are 10, and shading is 2.
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Enabled = Me.Show3D
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Depth = Me.Show3DDepth
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Elevation = Me.Show3DElevation
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Rotation = Me.Show3DRotation
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Shading = Me.Show3DShading
                            End If
                            If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle IsNot Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor1 = varColorSchema.PlotAreaColor
                                Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor2 = varColorSchema.PlotAreaColor
                            End If
                        End If
                        ' Footer and header are each checked along their whole chain, so a missing
                        ' link skips only that area's colours.
                        If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DFooter IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle IsNot Nothing Then
                            Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle.BackColor1 = varColorSchema.BackgroundColor
                            Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle.BackColor2 = varColorSchema.BackgroundColor
                        End If
                        If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DHeader IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle IsNot Nothing Then
                            Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle.BackColor1 = varColorSchema.BackgroundColor
                            Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle.BackColor2 = varColorSchema.BackgroundColor
                        End If
                        ' The legend's enabled flag is set even when no scheme was found, while
                        ' its colours are set only when one was.
                        If Me.CPGraph2DSetting.CPGraph2DLegend IsNot Nothing Then
                            If Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty IsNot Nothing Then
                                ' The legend follows ShowLegend, which defaults to False.
                                Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty.Enabled = Me.ShowLegend
                            End If
                            If varColorSchema IsNot Nothing AndAlso Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle IsNot Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle.BackColor1 = varColorSchema.BackgroundColor
                                Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle.BackColor2 = varColorSchema.BackgroundColor
                            End If
                        End If
                End If
                ' This line is reached only when nothing in the chart step threw, so True here
                ' marks a chart setting element that was created and, where its parts exist,
                ' adjusted in one pass.
                SaveCPGraph2DSetting = True
            End If

        Catch ex As Exception
            'Do nothing
        End Try
    End Sub
#End Region


End Class
#End Region
