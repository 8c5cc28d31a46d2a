' Fills in the query's settings XML. Each setting missing under mvarItemRoot is created in
' mvarQueryDocument with a default value and appended to that root. Except for Rules and
' ExtendedConfiguration, each new element is also kept in a field, so later reads and writes go
' straight to the node. Flags and numbers go in a value attribute, while table styles, the graph
' scheme name, the last measure and comments go in a CDATA child; table styles and the scheme name
' are taken from the client's defaults when it has them. The last step builds the CPGraph2DSetting
' element and brings the chart setup and the flat graph options into line, either pulling values
' from a client template or pushing the flat options and a colour scheme into the chart. The
' cached fields must already point at any elements loaded from a saved query before this runs, and
' SaveCPGraph2DSetting is True when it returns.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Common.Licensing
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ElementData
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStandard

Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, IQueryGraphStyle


#Region "Methods"
    ''' <summary>
    ''' Adds every setting element the query document lacks, each with its default value, under
    ''' mvarItemRoot. Existing elements are never overwritten, so values loaded from a saved
    ''' query survive. New elements are appended in the order of the code below, which fixes
    ''' their order in a freshly created document.
    ''' </summary>
    Protected Overridable Sub ReadQueryConfiguration()
        ' An exception at any step ends this block. Elements appended before it stay in the
        ' document, and the ones after it are not added.
        Try
            ' Holds whichever CDATA section is being built. Each use assigns a freshly created
            ' node before appending it, so no section is shared between two elements even though
            ' one variable serves them all.
            Dim oItemNode As System.Xml.XmlCDataSection

            ' Stays False unless both the client and its default table style are present.
            Dim bDefaultExists As Boolean = False
            ' Staging copy of the style text read from the client's default table style. It is
            ' overwritten before each use and only handed to CreateCDataSection, so its initial
            ' empty value is never written anywhere.
            Dim sData As String = ""

            ' Read once. The style sections further down copy from Client.DefaultTableStyle
            ' only when both the client and its default style are set, and get an empty CDATA
            ' section otherwise.
            If Not Me.Client Is Nothing Then
                ' The nested test keeps DefaultTableStyle from being read through a Client that is
                ' Nothing. That read would raise an exception and end the whole Try block before a
                ' single element is added.
                If Not Me.Client.DefaultTableStyle Is Nothing Then
                    ' The flag is computed once, but each style section reads
                    ' Me.Client.DefaultTableStyle again when it copies its text. The default style
                    ' is therefore expected to stay assigned for the rest of this method.
                    bDefaultExists = True
                End If
            End If

            'part I
            If mvarItemRoot.SelectSingleNode("Rules") Is Nothing Then
                ' Rules and ExtendedConfiguration have no cached field. They are looked up by
                ' name as direct children of mvarItemRoot and added empty only when absent.
                mvarItemRoot.AppendChild(mvarQueryDocument.CreateElement("Rules"))
            End If
            ' SelectSingleNode takes an XPath relative to mvarItemRoot, so only a direct child
            ' with exactly this name counts. An element of the same name nested deeper does not
            ' stop a new one from being appended.
            If mvarItemRoot.SelectSingleNode("ExtendedConfiguration") Is Nothing Then
                ' The new element is not stored in any field, so code that later needs it has to
                ' find it again by name under mvarItemRoot.
                mvarItemRoot.AppendChild(mvarQueryDocument.CreateElement("ExtendedConfiguration"))
            End If
            ' These checks test the cached fields, not the document. If a field is Nothing
            ' while an element of that name already sits under mvarItemRoot, a second element
            ' of that name is appended, so the fields must be bound to any existing nodes
            ' before this runs.
            If mvarItemNonEmptyCrossJoin Is Nothing Then
                ' CreateElement only makes a node owned by mvarQueryDocument; the node is not part
                ' of the tree until AppendChild below. The field is assigned first, so if the
                ' append fails the field keeps a detached node and a later call skips this block.
                mvarItemNonEmptyCrossJoin = mvarQueryDocument.CreateElement("NonEmptyCrossjoin")
                ' XmlConvert writes booleans as lower-case "true" or "false"; every flag below
                ' uses this same form.
                mvarItemNonEmptyCrossJoin.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                ' AppendChild places the element after all existing children of mvarItemRoot. In a
                ' document loaded from a saved query, any settings added here therefore end up
                ' after the settings it already had.
                mvarItemRoot.AppendChild(mvarItemNonEmptyCrossJoin)
            End If

            ' A saved document that already holds DiscardEmptyRows keeps its own text whatever it
            ' is, because the default is written only when the element is created.
            If mvarItemDiscardEmptyRows Is Nothing Then
                mvarItemDiscardEmptyRows = mvarQueryDocument.CreateElement("DiscardEmptyRows")
                ' DiscardEmptyRows and DiscardEmptyColumns default to True, unlike most flags
                ' here, which default to False.
                mvarItemDiscardEmptyRows.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                ' After this block and the next, a new document carries "true" for both
                ' DiscardEmptyRows and DiscardEmptyColumns, while NonEmptyCrossjoin above carries
                ' "false".
                mvarItemRoot.AppendChild(mvarItemDiscardEmptyRows)
            End If

            ' Same create, set and append steps as the rows flag; only the element name differs.
            If mvarItemDiscardEmptyColumns Is Nothing Then
                mvarItemDiscardEmptyColumns = mvarQueryDocument.CreateElement("DiscardEmptyColumns")
                mvarItemDiscardEmptyColumns.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarItemDiscardEmptyColumns)
            End If

            ' AllMembers starts as "false". Like every flag here, it is only set on creation and
            ' never reset by this method.
            If mvarItemAllMembers Is Nothing Then
                mvarItemAllMembers = mvarQueryDocument.CreateElement("AllMembers")
                mvarItemAllMembers.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemAllMembers)
            End If

            If mvarItemMeasurePosition Is Nothing Then
                ' The value attribute is still written, holding an empty string, so a reader that
                ' looks for the attribute finds it even before any position is stored.
                mvarItemMeasurePosition = mvarQueryDocument.CreateElement("MeasurePosition")
                ' MeasurePosition starts with an empty value rather than a position.
                mvarItemMeasurePosition.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarItemMeasurePosition)
            End If

            ' AkBool and AkString further down have matching names but different shapes: AkBool
            ' starts as the text "false" and AkString as an empty string.
            If mvarItemAkBool Is Nothing Then
                mvarItemAkBool = mvarQueryDocument.CreateElement("AkBool")
                mvarItemAkBool.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemAkBool)
            End If

            ' The fields for DoWeHaveAverage and DoWeHaveSum drop the mvarItem prefix the other
            ' fields use, but the element names still match the field names after the mvar prefix.
            If mvarDoWeHaveAverage Is Nothing Then
                mvarDoWeHaveAverage = mvarQueryDocument.CreateElement("DoWeHaveAverage")
                mvarDoWeHaveAverage.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDoWeHaveAverage)
            End If
            ' DoWeHaveSum is appended straight after DoWeHaveAverage, so in a document built from
            ' scratch the two sit next to each other.
            If mvarDoWeHaveSum Is Nothing Then
                mvarDoWeHaveSum = mvarQueryDocument.CreateElement("DoWeHaveSum")
                mvarDoWeHaveSum.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDoWeHaveSum)
            End If


            ' IsPivotTable and IsMixedTable both start as "false", so a new document sets neither
            ' flag.
            If mvarIsPivotTable Is Nothing Then
                mvarIsPivotTable = mvarQueryDocument.CreateElement("IsPivotTable")
                mvarIsPivotTable.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarIsPivotTable)
            End If
            ' The value is written through XmlConvert like the other flags, so it reads "false",
            ' not the "False" that Boolean.ToString would give.
            If mvarIsMixedTable Is Nothing Then
                mvarIsMixedTable = mvarQueryDocument.CreateElement("IsMixedTable")
                mvarIsMixedTable.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarIsMixedTable)
            End If

            If mvarItemAkString Is Nothing Then
                mvarItemAkString = mvarQueryDocument.CreateElement("AkString")
                mvarItemAkString.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarItemAkString)
            End If

            ' TableOperationsListPacked and TableOperationsBaseMDX both start with an empty value
            ' attribute, and nothing in this method fills them.
            If mvarTableOperationsListPacked Is Nothing Then
                mvarTableOperationsListPacked = mvarQueryDocument.CreateElement("TableOperationsListPacked")
                mvarTableOperationsListPacked.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarTableOperationsListPacked)
            End If
            ' As with the packed list, an empty attribute is written rather than leaving the
            ' attribute out, so the element has the same shape whether or not a value has been
            ' stored.
            If mvarTableOperationsBaseMDX Is Nothing Then
                mvarTableOperationsBaseMDX = mvarQueryDocument.CreateElement("TableOperationsBaseMDX")
                mvarTableOperationsBaseMDX.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarTableOperationsBaseMDX)
            End If

            If mvarItemIsMGDefault Is Nothing Then
                ' The element name is MGDefault while the field is mvarItemIsMGDefault. Code that
                ' binds this field to a loaded document has to look for MGDefault, or this block
                ' adds a second copy.
                mvarItemIsMGDefault = mvarQueryDocument.CreateElement("MGDefault")
                mvarItemIsMGDefault.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemIsMGDefault)
            End If

            ' ShortNames starts as "false" and sits between MGDefault and CellProperties in a
            ' document built from scratch.
            If mvarItemShortNames Is Nothing Then
                mvarItemShortNames = mvarQueryDocument.CreateElement("ShortNames")
                mvarItemShortNames.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemShortNames)
            End If

            If mvarItemUseCellProperties Is Nothing Then
                ' Another name mismatch: mvarItemUseCellProperties is stored under the element
                ' name CellProperties, without the Use prefix.
                mvarItemUseCellProperties = mvarQueryDocument.CreateElement("CellProperties")
                mvarItemUseCellProperties.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemUseCellProperties)
            End If

            ' The CELL_* elements are created with a False flag regardless of the
            ' CellProperties value above.
            If mvarCELL_BACK_COLOR Is Nothing Then
                ' The CELL_* element names match their field suffixes except for CELL_ORDINAL and
                ' CELL_EVALUATION_LIST, whose fields carry a doubled CELL_ prefix.
                mvarCELL_BACK_COLOR = mvarQueryDocument.CreateElement("CELL_BACK_COLOR")
                mvarCELL_BACK_COLOR.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_BACK_COLOR)
            End If
            If mvarCELL_FORE_COLOR Is Nothing Then
                mvarCELL_FORE_COLOR = mvarQueryDocument.CreateElement("CELL_FORE_COLOR")
                mvarCELL_FORE_COLOR.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_FORE_COLOR)
            End If
            ' CELL_FONT_SIZE holds a boolean flag here, not a size; it starts as "false" like the
            ' rest of the group.
            If mvarCELL_FONT_SIZE Is Nothing Then
                mvarCELL_FONT_SIZE = mvarQueryDocument.CreateElement("CELL_FONT_SIZE")
                mvarCELL_FONT_SIZE.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_FONT_SIZE)
            End If
            If mvarCELL_FONT_FLAG Is Nothing Then
                mvarCELL_FONT_FLAG = mvarQueryDocument.CreateElement("CELL_FONT_FLAG")
                mvarCELL_FONT_FLAG.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_FONT_FLAG)
            End If
            ' CELL_VALUE and CELL_FORMATTED_VALUE are separate elements, so each one can be
            ' switched on without the other.
            If mvarCELL_VALUE Is Nothing Then
                mvarCELL_VALUE = mvarQueryDocument.CreateElement("CELL_VALUE")
                mvarCELL_VALUE.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_VALUE)
            End If
            If mvarCELL_FORMATTED_VALUE Is Nothing Then
                mvarCELL_FORMATTED_VALUE = mvarQueryDocument.CreateElement("CELL_FORMATTED_VALUE")
                mvarCELL_FORMATTED_VALUE.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_FORMATTED_VALUE)
            End If
            If mvarCELL_CELL_ORDINAL Is Nothing Then
                ' The field is mvarCELL_CELL_ORDINAL but the element is CELL_ORDINAL, without the
                ' doubled prefix.
                mvarCELL_CELL_ORDINAL = mvarQueryDocument.CreateElement("CELL_ORDINAL")
                mvarCELL_CELL_ORDINAL.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_CELL_ORDINAL)
            End If
            If mvarCELL_FORMAT_STRING Is Nothing Then
                mvarCELL_FORMAT_STRING = mvarQueryDocument.CreateElement("CELL_FORMAT_STRING")
                mvarCELL_FORMAT_STRING.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_FORMAT_STRING)
            End If
            If mvarCELL_CELL_EVALUATION_LIST Is Nothing Then
                ' Same mismatch as the ordinal: the field carries CELL_CELL_ while the element
                ' name starts with a single CELL_.
                mvarCELL_CELL_EVALUATION_LIST = mvarQueryDocument.CreateElement("CELL_EVALUATION_LIST")
                mvarCELL_CELL_EVALUATION_LIST.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_CELL_EVALUATION_LIST)
            End If
            If mvarCELL_NON_EMPTY_BEHAVIOR Is Nothing Then
                ' CELL_NON_EMPTY_BEHAVIOR and CELL_SOLVE_ORDER close the group of eleven CELL_*
                ' elements, which are appended in the order written here.
                mvarCELL_NON_EMPTY_BEHAVIOR = mvarQueryDocument.CreateElement("CELL_NON_EMPTY_BEHAVIOR")
                mvarCELL_NON_EMPTY_BEHAVIOR.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_NON_EMPTY_BEHAVIOR)
            End If
            If mvarCELL_SOLVE_ORDER Is Nothing Then
                mvarCELL_SOLVE_ORDER = mvarQueryDocument.CreateElement("CELL_SOLVE_ORDER")
                mvarCELL_SOLVE_ORDER.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarCELL_SOLVE_ORDER)
            End If

            ' AllowOnlyDistinctMembers starts as "false" and is appended after the CELL_* group.
            If mvarItemAllowOnlyDistinctMembers Is Nothing Then
                mvarItemAllowOnlyDistinctMembers = mvarQueryDocument.CreateElement("AllowOnlyDistinctMembers")
                mvarItemAllowOnlyDistinctMembers.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemAllowOnlyDistinctMembers)
            End If

            If mvarItemMeasureInColumn Is Nothing Then
                mvarItemMeasureInColumn = mvarQueryDocument.CreateElement("MeasureInColumn")
                ' MeasureInColumn and AutoExecution are among the few data options that
                ' default to True.
                mvarItemMeasureInColumn.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarItemMeasureInColumn)
            End If
            If mvarItemAutoExecution Is Nothing Then
                ' AutoExecution is the last setting of the first group; the graph and display
                ' settings follow it.
                mvarItemAutoExecution = mvarQueryDocument.CreateElement("AutoExecution")
                mvarItemAutoExecution.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarItemAutoExecution)
            End If

            'part II graph 
            If mvarItemShow2DGraph Is Nothing Then
                ' Show2DGraph and ShowCurrentmemberGraph both start as "false".
                mvarItemShow2DGraph = mvarQueryDocument.CreateElement("Show2DGraph")
                mvarItemShow2DGraph.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemShow2DGraph)
            End If
            If mvarItemShowCurrentmemberGraph Is Nothing Then
                mvarItemShowCurrentmemberGraph = mvarQueryDocument.CreateElement("ShowCurrentmemberGraph")
                mvarItemShowCurrentmemberGraph.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarItemShowCurrentmemberGraph)
            End If

            If mvarItemTableDisplayMode Is Nothing Then
                mvarItemTableDisplayMode = mvarQueryDocument.CreateElement("TableDisplayMode")
                ' Enum values are stored by member name through ToString, for example
                ' "DISPLAY_TABLE". Renaming the enum member changes the text written into new
                ' documents.
                mvarItemTableDisplayMode.SetAttribute("value", DisplayModeEnum.DISPLAY_TABLE.ToString())
                ' Appended after its value is set, like the other attribute-based settings; only
                ' the CDATA style sections append the element before filling it.
                mvarItemRoot.AppendChild(mvarItemTableDisplayMode)
            End If
            If mvarItemTableResultsDisplay Is Nothing Then
                mvarItemTableResultsDisplay = mvarQueryDocument.CreateElement("TableResultsDisplay")
                ' Stored by member name, for example "PIVOT_GRID", so the same renaming rule
                ' applies.
                mvarItemTableResultsDisplay.SetAttribute("value", GridResultsModeEnum.PIVOT_GRID.ToString())
                ' TableResultsDisplay sits right after TableDisplayMode in a new document, and
                ' both store enum member names, not numbers.
                mvarItemRoot.AppendChild(mvarItemTableResultsDisplay)
            End If

            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                mvarItemQueryTableRowHeaderStyle = mvarQueryDocument.CreateElement("TableRowHeaderStyle")
                ' Each style element is appended first and given its CDATA child afterwards.
                ' Both belong to mvarQueryDocument, so this order does not change the result.
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)

                ' An empty CDATA section is made first and replaced when a default exists.
                ' Every newly created style element therefore ends with exactly one CDATA
                ' child, either empty or copied from the client's default style.
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                ' With bDefaultExists True, the empty section created just above is replaced
                ' before it is attached, so it never enters the document. Example: a default row
                ' header style of "abc" gives
                ' <TableRowHeaderStyle><![CDATA[abc]]></TableRowHeaderStyle>, and without a
                ' default the same element holds <![CDATA[]]>.
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryTableRowHeaderStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                ' The element has no value attribute, so readers must take its text from this
                ' CDATA child.
                mvarItemQueryTableRowHeaderStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                ' The same pattern repeats for each style section below; only the element name and
                ' the DefaultTableStyle property that is read change.
                mvarItemQueryTableColumnHeaderStyle = mvarQueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    ' The column header text comes from QueryTableColumnHeaderStyle, the
                    ' counterpart of the row header property used just above.
                    sData = Me.Client.DefaultTableStyle.QueryTableColumnHeaderStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryTableColumnHeaderStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                ' Row and column headers each have a normal and an extra style, four header style
                ' sections in all, each copied from the matching DefaultTableStyle property.
                mvarItemQueryTableExtraRowHeaderStyle = mvarQueryDocument.CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryTableExtraRowHeaderStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                ' The extra column header style is the last of the four header sections; the data
                ' style follows.
                mvarItemQueryTableExtraColumnHeaderStyle = mvarQueryDocument.CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryTableExtraColumnHeaderStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryTableDataStyle Is Nothing Then
                ' The element is named DataStyle, while the text comes from QueryTableDataStyle
                ' and the field is mvarItemQueryTableDataStyle.
                mvarItemQueryTableDataStyle = mvarQueryDocument.CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryTableDataStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryTableDataStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryTableEmptyAreaStyle Is Nothing Then
                ' EmptyArea drops the Style suffix that neighbouring element names carry; its text
                ' comes from QueryTableEmptyAreaStyle.
                mvarItemQueryTableEmptyAreaStyle = mvarQueryDocument.CreateElement("EmptyArea")
                mvarItemRoot.AppendChild(mvarItemQueryTableEmptyAreaStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryTableEmptyAreaStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryTableEmptyAreaStyle.AppendChild(oItemNode)
            End If

            If mvarItemQuerySumsRightStyle Is Nothing Then
                ' The summary sections mostly come in sets of three positions, Right, Bottom and
                ' RightBottom: sums here, then percent in set, percent in series, average, rank
                ' and difference. Max and Min each have a single section, and so does Subtotal at
                ' the end.
                mvarItemQuerySumsRightStyle = mvarQueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QuerySumsRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQuerySumsRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQuerySumsBottomStyle Is Nothing Then
                ' The bottom sums style reads QuerySumsBottomStyle, keeping the element name and
                ' the property name the same.
                mvarItemQuerySumsBottomStyle = mvarQueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QuerySumsBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQuerySumsBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                ' RightBottom completes the sums set of three positions.
                mvarItemQuerySumsRightBottomStyle = mvarQueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QuerySumsRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQuerySumsRightBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSetRightStyle Is Nothing Then
                ' First of the percent-in-set set of three; element and property names match.
                mvarItemQueryPercentInSetRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSetRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSetRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSetBottomStyle Is Nothing Then
                ' The bottom position of the percent-in-set set, copied from
                ' QueryPercentInSetBottomStyle.
                mvarItemQueryPercentInSetBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetBottomStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSetBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSetBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
                ' RightBottom completes the percent-in-set set.
                mvarItemQueryPercentInSetRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSetRightBottomStyle)

                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSetRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSetRightBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
                ' Percent in series follows the same three-position layout as percent in set.
                mvarItemQueryPercentInSeriesRightStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSeriesRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSeriesRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
                ' The bottom position of the percent-in-series set, copied from
                ' QueryPercentInSeriesBottomStyle.
                mvarItemQueryPercentInSeriesBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSeriesBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSeriesBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
                ' RightBottom completes the percent-in-series set.
                mvarItemQueryPercentInSeriesRightBottomStyle = mvarQueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryPercentInSeriesRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryMaxStyle Is Nothing Then
                ' QueryMaxStyle and QueryMinStyle have no Right, Bottom or RightBottom variants;
                ' each is a single section.
                mvarItemQueryMaxStyle = mvarQueryDocument.CreateElement("QueryMaxStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryMaxStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryMaxStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryMinStyle Is Nothing Then
                ' The min style is copied from QueryMinStyle in the same way as the max style
                ' above.
                mvarItemQueryMinStyle = mvarQueryDocument.CreateElement("QueryMinStyle")
                mvarItemRoot.AppendChild(mvarItemQueryMinStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryMinStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryMinStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryAverageRightStyle Is Nothing Then
                ' Average returns to the three-position layout after the single Max and Min
                ' sections.
                mvarItemQueryAverageRightStyle = mvarQueryDocument.CreateElement("QueryAverageRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryAverageRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryAverageRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryAverageBottomStyle Is Nothing Then
                ' The bottom position of the average set, copied from QueryAverageBottomStyle.
                mvarItemQueryAverageBottomStyle = mvarQueryDocument.CreateElement("QueryAverageBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryAverageBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryAverageBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryAverageRightBottomStyle Is Nothing Then
                ' RightBottom completes the average set.
                mvarItemQueryAverageRightBottomStyle = mvarQueryDocument.CreateElement("QueryAverageRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryAverageRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryAverageRightBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryRankRightStyle Is Nothing Then
                ' The rank set starts here, but its RightBottom section is created only after
                ' TableStyleType.
                mvarItemQueryRankRightStyle = mvarQueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryRankRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryRankRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryRankBottomStyle Is Nothing Then
                ' The bottom position of the rank set, copied from QueryRankBottomStyle.
                mvarItemQueryRankBottomStyle = mvarQueryDocument.CreateElement("QueryRankBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryRankBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryRankBottomStyle.AppendChild(oItemNode)
            End If

            ' TableStyleType follows the style-section pattern and holds its value in CDATA
            ' instead of a value attribute.
            If mvarItemQueryStyleType_Table Is Nothing Then
                mvarItemQueryStyleType_Table = mvarQueryDocument.CreateElement("TableStyleType")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Table)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    ' The style type is copied from QueryStyleType_Table on the default table
                    ' style, in the same way as the style texts.
                    sData = Me.Client.DefaultTableStyle.QueryStyleType_Table
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryStyleType_Table.AppendChild(oItemNode)
            End If

            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                ' Because TableStyleType is created before this block, a document built from
                ' scratch holds QueryRankBottomStyle, TableStyleType and QueryRankRightBottomStyle
                ' in that order.
                mvarItemQueryRankRightBottomStyle = mvarQueryDocument.CreateElement("QueryRankRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryRankRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryRankRightBottomStyle.AppendChild(oItemNode)
            End If
            'difference
            If mvarItemQueryDifferenceRightStyle Is Nothing Then
                ' The difference sections use the same three positions as the rank sections.
                mvarItemQueryDifferenceRightStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryDifferenceRightStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryDifferenceRightStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryDifferenceBottomStyle Is Nothing Then
                ' The bottom position of the difference set, copied from
                ' QueryDifferenceBottomStyle.
                mvarItemQueryDifferenceBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryDifferenceBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryDifferenceBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
                ' RightBottom completes the difference set.
                mvarItemQueryDifferenceRightBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QueryDifferenceRightBottomStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQueryDifferenceRightBottomStyle.AppendChild(oItemNode)
            End If

            If mvarItemQuerySubtotalStyle Is Nothing Then
                ' QuerySubtotalStyle is the last CDATA section copied from the client's default
                ' table style.
                mvarItemQuerySubtotalStyle = mvarQueryDocument.CreateElement("QuerySubtotalStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                If bDefaultExists Then
                    sData = Me.Client.DefaultTableStyle.QuerySubtotalStyle
                    oItemNode = mvarQueryDocument.CreateCDataSection(sData)
                End If
                mvarItemQuerySubtotalStyle.AppendChild(oItemNode)
            End If

            ' Header lengths start as the text "0" in the value attribute.
            If mvarItemQueryTableRowHeaderLength Is Nothing Then
                mvarItemQueryTableRowHeaderLength = mvarQueryDocument.CreateElement("TableRowHeaderLength")
                mvarItemQueryTableRowHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderLength)
            End If
            If mvarItemQueryTableColumnHeaderLength Is Nothing Then
                ' The column header length starts as the same "0" text as the row header length.
                mvarItemQueryTableColumnHeaderLength = mvarQueryDocument.CreateElement("TableColumnHeaderLength")
                mvarItemQueryTableColumnHeaderLength.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderLength)
            End If


            'part III graph style
            If mvarItemGraphType Is Nothing Then
                ' Numeric defaults in this part are written as literal strings rather than through
                ' XmlConvert, so their text is exactly what appears here, such as "2" for
                ' GraphType.
                mvarItemGraphType = mvarQueryDocument.CreateElement("GraphType")
                mvarItemGraphType.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarItemGraphType)
            End If

            If mvarShowLegend Is Nothing Then
                ' Element names in this part carry a Graph prefix that the fields, such as
                ' mvarShowLegend, do not.
                mvarShowLegend = mvarQueryDocument.CreateElement("GraphShowLegend")
                mvarShowLegend.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowLegend)
            End If

            If mvarShowLabels Is Nothing Then
                ' General labels start off, while the X and Y label flags below start on.
                mvarShowLabels = mvarQueryDocument.CreateElement("GraphShowLabels")
                mvarShowLabels.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowLabels)
            End If

            ' GraphShowLabelsX starts as "true", one of the few graph flags that do.
            If mvarShowLabelsX Is Nothing Then
                mvarShowLabelsX = mvarQueryDocument.CreateElement("GraphShowLabelsX")
                mvarShowLabelsX.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowLabelsX)
            End If

            ' Matches the X label flag, so both axis label flags start on together.
            If mvarShowLabelsY Is Nothing Then
                mvarShowLabelsY = mvarQueryDocument.CreateElement("GraphShowLabelsY")
                mvarShowLabelsY.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowLabelsY)
            End If

            If mvarShowInverted Is Nothing Then
                ' Inverted starts off, while outline and stacked start on.
                mvarShowInverted = mvarQueryDocument.CreateElement("GraphShowInverted")
                mvarShowInverted.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShowInverted)
            End If

            If mvarShowOutline Is Nothing Then
                mvarShowOutline = mvarQueryDocument.CreateElement("GraphShowOutline")
                mvarShowOutline.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowOutline)
            End If

            If mvarShowStacked Is Nothing Then
                ' GraphShowStacked starts as "true", like GraphShowOutline just above.
                mvarShowStacked = mvarQueryDocument.CreateElement("GraphShowStacked")
                mvarShowStacked.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarShowStacked)
            End If

            If mvarDrawGradient Is Nothing Then
                ' Gradient and hatched drawing both start as "false".
                mvarDrawGradient = mvarQueryDocument.CreateElement("GraphDrawGradient")
                mvarDrawGradient.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDrawGradient)
            End If

            If mvarDrawHatched Is Nothing Then
                mvarDrawHatched = mvarQueryDocument.CreateElement("GraphDrawHatched")
                mvarDrawHatched.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarDrawHatched)
            End If

            If mvarItemQueryStyleType_Graph Is Nothing Then
                mvarItemQueryStyleType_Graph = mvarQueryDocument.CreateElement("GraphStyleType")
                ' GraphStyleType, unlike TableStyleType, keeps its value in an attribute and
                ' starts empty.
                mvarItemQueryStyleType_Graph.SetAttribute("value", "")
                mvarItemRoot.AppendChild(mvarItemQueryStyleType_Graph)
            End If

            If mvarGridLinesAxisX Is Nothing Then
                ' With both grid line flags starting as "true", the template-free branch below
                ' sets GridMajor and GridMinor to True on both axes for a new document.
                mvarGridLinesAxisX = mvarQueryDocument.CreateElement("GraphGridLinesAxisX")
                mvarGridLinesAxisX.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarGridLinesAxisX)
            End If


            If mvarGridLinesAxisY Is Nothing Then
                mvarGridLinesAxisY = mvarQueryDocument.CreateElement("GraphGridLinesAxisY")
                mvarGridLinesAxisY.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarGridLinesAxisY)
            End If

            If mvarAxisXReversed Is Nothing Then
                ' Reversed flags start off and visible flags start on for both axes; these are the
                ' values pushed into the chart when there is no template.
                mvarAxisXReversed = mvarQueryDocument.CreateElement("GraphAxisXReversed")
                mvarAxisXReversed.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarAxisXReversed)
            End If

            If mvarAxisXVisible Is Nothing Then
                mvarAxisXVisible = mvarQueryDocument.CreateElement("GraphAxisXVisible")
                mvarAxisXVisible.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarAxisXVisible)
            End If

            If mvarAxisYReversed Is Nothing Then
                mvarAxisYReversed = mvarQueryDocument.CreateElement("GraphAxisYReversed")
                mvarAxisYReversed.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarAxisYReversed)
            End If

            If mvarAxisYVisible Is Nothing Then
                mvarAxisYVisible = mvarQueryDocument.CreateElement("GraphAxisYVisible")
                mvarAxisYVisible.SetAttribute("value", System.Xml.XmlConvert.ToString(True))
                mvarItemRoot.AppendChild(mvarAxisYVisible)
            End If

            If mvarShow3D Is Nothing Then
                ' Show3D starts as "false", depth, elevation and rotation start at "10" and
                ' shading at "2"; when a template's 3D view is copied below, all five are
                ' overwritten from it.
                mvarShow3D = mvarQueryDocument.CreateElement("GraphShow3D")
                mvarShow3D.SetAttribute("value", System.Xml.XmlConvert.ToString(False))
                mvarItemRoot.AppendChild(mvarShow3D)
            End If

            If mvarShow3DDepth Is Nothing Then
                mvarShow3DDepth = mvarQueryDocument.CreateElement("GraphShow3DDepth")
                mvarShow3DDepth.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DDepth)
            End If

            If mvarShow3DElevation Is Nothing Then
                mvarShow3DElevation = mvarQueryDocument.CreateElement("GraphShow3DElevation")
                mvarShow3DElevation.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DElevation)
            End If

            If mvarShow3DRotation Is Nothing Then
                mvarShow3DRotation = mvarQueryDocument.CreateElement("GraphShow3DRotation")
                mvarShow3DRotation.SetAttribute("value", "10")
                mvarItemRoot.AppendChild(mvarShow3DRotation)
            End If

            If mvarShow3DShading Is Nothing Then
                mvarShow3DShading = mvarQueryDocument.CreateElement("GraphShow3DShading")
                mvarShow3DShading.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarShow3DShading)
            End If

            If mvarClusterOverlap Is Nothing Then
                ' The cluster overlap, cluster width and offset defaults are plain text too: "0",
                ' "2" and "25".
                mvarClusterOverlap = mvarQueryDocument.CreateElement("GraphClusterOverlap")
                mvarClusterOverlap.SetAttribute("value", "0")
                mvarItemRoot.AppendChild(mvarClusterOverlap)
            End If
            If mvarClusterWidth Is Nothing Then
                mvarClusterWidth = mvarQueryDocument.CreateElement("GraphClusterWidth")
                mvarClusterWidth.SetAttribute("value", "2")
                mvarItemRoot.AppendChild(mvarClusterWidth)
            End If
            If mvarOffset Is Nothing Then
                mvarOffset = mvarQueryDocument.CreateElement("GraphOffset")
                mvarOffset.SetAttribute("value", "25")
                mvarItemRoot.AppendChild(mvarOffset)
            End If

            If mvarItemPanelDirection Is Nothing Then
                mvarItemPanelDirection = mvarQueryDocument.CreateElement("PanelDirection")
                ' Stored by member name, here "Vertical", so the same renaming rule applies.
                mvarItemPanelDirection.SetAttribute("value", NameOf(QueryDocumentDirection.Vertical))
                ' PanelDirection and PanelLag are the last settings of the graph part.
                mvarItemRoot.AppendChild(mvarItemPanelDirection)
            End If

            If mvarItemPanelLag Is Nothing Then
                mvarItemPanelLag = mvarQueryDocument.CreateElement("PanelLag")
                ' XmlConvert.ToString(0) writes "0", the same text as the literal numeric
                ' defaults above.
                mvarItemPanelLag.SetAttribute("value", System.Xml.XmlConvert.ToString(0))
                ' From here on, the remaining elements hold CDATA text or other child nodes rather
                ' than a value attribute.
                mvarItemRoot.AppendChild(mvarItemPanelLag)
            End If
            'part IIII - other definitions

            If mvarLastMeasure Is Nothing Then
                ' Starts with a single empty CDATA child, the same shape as the style
                ' sections.
                mvarLastMeasure = mvarQueryDocument.CreateElement("GraphLastMeasure")
                ' The last measure is not taken from the client; it starts with no text at all.
                mvarItemRoot.AppendChild(mvarLastMeasure)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                mvarLastMeasure.AppendChild(oItemNode)
            End If
            If mvarSchemaName Is Nothing Then
                ' The scheme name is stored as CDATA text, not in a value attribute like the other
                ' graph settings.
                mvarSchemaName = mvarQueryDocument.CreateElement("GraphSchemaName")
                mvarItemRoot.AppendChild(mvarSchemaName)
                ' "Red Sky" is the scheme name used when there is no client or the client has
                ' no default colour scheme. Otherwise the ItemName of the client's default
                ' scheme replaces it.
                oItemNode = mvarQueryDocument.CreateCDataSection("Red Sky")
                If Not Me.Client Is Nothing Then
                    If Not Me.Client.DefaultQueryGraphColorSchema Is Nothing Then
                        ' The two checks are nested so that the scheme is read only through a
                        ' client that is set; either one being Nothing leaves "Red Sky" in place.
                        oItemNode = mvarQueryDocument.CreateCDataSection(Me.Client.DefaultQueryGraphColorSchema.ItemName)
                    End If
                End If

                mvarSchemaName.AppendChild(oItemNode)
            End If

            ' These three style containers are created empty, with neither a value attribute
            ' nor a CDATA child.
            If mvarItemQueryExceptionsStyle Is Nothing Then
                mvarItemQueryExceptionsStyle = mvarQueryDocument.CreateElement("QueryExceptionsStyles")
                ' These containers have no default content, so a new document holds them as bare
                ' elements.
                mvarItemRoot.AppendChild(mvarItemQueryExceptionsStyle)
            End If
            If mvarItemQueryMeasuresStyle Is Nothing Then
                mvarItemQueryMeasuresStyle = mvarQueryDocument.CreateElement("QueryMeasuresStyles")
                mvarItemRoot.AppendChild(mvarItemQueryMeasuresStyle)
            End If
            If mvarItemQueryMembersStyle Is Nothing Then
                mvarItemQueryMembersStyle = mvarQueryDocument.CreateElement("QueryMembersStyles")
                mvarItemRoot.AppendChild(mvarItemQueryMembersStyle)
            End If

            If mvarItemComments Is Nothing Then
                ' Comments also starts with one empty CDATA child.
                mvarItemComments = mvarQueryDocument.CreateElement("Comments")
                ' The element goes into the tree before its CDATA child is added, the same order
                ' used for the style sections.
                mvarItemRoot.AppendChild(mvarItemComments)
                oItemNode = mvarQueryDocument.CreateCDataSection("")
                mvarItemComments.AppendChild(oItemNode)
            End If


            If mvarItemCPGraph2DSetting Is Nothing Then
                ' Local to this block, so it records only whether the template was copied during
                ' this call; a CPGraph2DSetting element that already existed never reaches the
                ' sync code below.
                Dim bDefaultCPGraph2DSettingExists As Boolean = False
                ' The element name comes from the class name, so renaming CPGraph2DSetting
                ' changes the element name written into new documents.
                mvarItemCPGraph2DSetting = mvarQueryDocument.CreateElement(GetType(CPGraph2DSetting).Name)
                ' The element is appended empty and filled afterwards through InnerXml, so the
                ' template's children become children of this node inside mvarQueryDocument.
                mvarItemRoot.AppendChild(mvarItemCPGraph2DSetting)
                ' If the client has no default template, the new element stays empty.
                If Not Me.Client Is Nothing Then
                    ' Both checks must pass for the template to be copied; otherwise the element
                    ' stays empty and the flag stays False.
                    If Not Me.Client.DefaultCPGraph2DSetting Is Nothing Then
                        ' The template's inner XML becomes the new element's content. The flag
                        ' is set only here, so a missing client or missing default template
                        ' sends the code to the colour scheme branch.
                        mvarItemCPGraph2DSetting.InnerXml = Me.Client.DefaultCPGraph2DSetting.GetInnerXML()
                        bDefaultCPGraph2DSettingExists = True
                    End If
                End If
                ' SaveCPGraph2DSetting is held False while the chart setup and the query's
                ' flat graph options are brought in line with each other below. It is set True
                ' again at the end of this block, so anything reading the flag in between sees
                ' False.
                SaveCPGraph2DSetting = False
                ' When CPGraph2DSetting is Nothing, nothing is synced in either direction; the
                ' element keeps the template XML or stays empty.
                If Not Me.CPGraph2DSetting Is Nothing Then
                    ' With a client template, the copied chart setup is the source: its axis
                    ' and 3D values are read into the query's flat options. Only the legend
                    ' flag flows the other way, from ShowLegend into the chart.
                    If bDefaultCPGraph2DSettingExists Then
                        ' Each level of the chart object is tested before it is read, since any of
                        ' them can be Nothing even when the template XML was copied.
                        If Not Me.CPGraph2DSetting.CPGraph2DChartArea Is Nothing Then
                            If Not Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing Then
                                ' Axis values are copied only when the chart area and that
                                ' axis exist; otherwise the flat options keep their stored
                                ' values or the defaults set above.
                                AxisXVisible = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Visible
                                AxisXReversed = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Reversed
                                ' One flag stands for two chart settings, so both grid lines must
                                ' be on for it to read True. Example: GridMajor True and GridMinor
                                ' False give GridLinesAxisX = False, and if that value is later
                                ' pushed back, both grid lines become False.
                                GridLinesAxisX = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMajor AndAlso Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMinor
                            End If
                            If Not Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing Then
                                AxisYVisible = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Visible
                                AxisYReversed = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Reversed
                                ' The Y axis follows the same rule: GridMajor True with GridMinor
                                ' True is the only pair that yields True.
                                GridLinesAxisY = Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMajor AndAlso Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMinor
                            End If

                        End If
                        ' AndAlso stops at the first Nothing, so CPGraph2DPlotAreaView3D is read
                        ' only when the plot area exists.
                        If Not Me.CPGraph2DSetting.CPGraph2DPlotArea Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D Is Nothing Then
                            ' Template 3D values replace whatever the flat 3D options held,
                            ' including the defaults written above.
                            Show3D = Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Enabled
                            ' Example: a template view with Depth 30 replaces the "10" written
                            ' above, so the flat option and the chart agree on 30.
                            Show3DDepth = Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Depth
                            Show3DElevation = Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Elevation
                            Show3DRotation = Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Rotation
                            Show3DShading = Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Shading
                        End If
                        If Not Me.CPGraph2DSetting.CPGraph2DLegend Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing Then
                            ' ShowLegend here is the stored flag, which is False when its
                            ' element was just created above.
                            Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty.Enabled = ShowLegend
                        End If

                    Else

                        ' Without a template, the chart is filled from the named colour scheme
                        ' and the flat options. If no scheme is found under SchemaName, only the
                        ' colours are left as they are.
                        Dim oColorSchema As QueryGraphColorSchema = Me.GetColorSchema(SchemaName)
                            ' All colours below come from this one oColorSchema object, looked up
                            ' once by SchemaName. The chart section also needs the chart and its
                            ' style object present before its back colours are set.
                            If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DChart Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle Is Nothing Then
                                ' Both back colours of a section get the same scheme colour,
                                ' so each of these sections is given a single colour rather
                                ' than two.
                                Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor1 = oColorSchema.BackgroundColor
                                Me.CPGraph2DSetting.CPGraph2DChart.CPGraph2DStyle.BackColor2 = oColorSchema.BackgroundColor
                            End If
                            If Not Me.CPGraph2DSetting.CPGraph2DChartArea Is Nothing Then
                                If Not Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX Is Nothing Then
                                    ' Here the flow runs the other way from the template branch:
                                    ' the chart takes its axis values from the flat options. For a
                                    ' new document that means Visible True and Reversed False on
                                    ' both axes.
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Visible = AxisXVisible
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.Reversed = AxisXReversed
                                    ' One stored flag drives both the major and the minor grid
                                    ' lines of each axis.
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMajor = GridLinesAxisX
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisX.GridMinor = GridLinesAxisX
                                End If
                                ' The Y axis is set independently of the X axis, so a chart area
                                ' missing one axis still has the other updated.
                                If Not Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY Is Nothing Then
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Visible = AxisYVisible
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.Reversed = AxisYReversed
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMajor = GridLinesAxisY
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DChartAreaAxisY.GridMinor = GridLinesAxisY
                                End If
                                ' This colour test sits inside the chart area check, so a missing
                                ' chart area skips both its axes and its colours.
                                If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle Is Nothing Then
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor1 = oColorSchema.BackgroundColor
                                    Me.CPGraph2DSetting.CPGraph2DChartArea.CPGraph2DStyle.BackColor2 = oColorSchema.BackgroundColor
                                End If
                            End If
                            ' A missing plot area skips both the 3D values and the plot area
                            ' colour.
                            If Not Me.CPGraph2DSetting.CPGraph2DPlotArea Is Nothing Then
                                If Not Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D Is Nothing Then
                                    ' Here the flat 3D options are pushed into the chart, the
                                    ' reverse of the template branch.
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Enabled = Show3D
                                    ' When Show3D through Show3DShading still return the defaults
                                    ' written above, this pushes Enabled False, Depth 10,
                                    ' Elevation 10, Rotation 10 and Shading 2 into the chart.
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Depth = Show3DDepth
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Elevation = Show3DElevation
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Rotation = Show3DRotation
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DPlotAreaView3D.Shading = Show3DShading
                                End If
                                If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle Is Nothing Then
                                    ' The plot area is the only section that takes
                                    ' PlotAreaColor; every other section takes
                                    ' BackgroundColor.
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor1 = oColorSchema.PlotAreaColor
                                    Me.CPGraph2DSetting.CPGraph2DPlotArea.CPGraph2DStyle.BackColor2 = oColorSchema.PlotAreaColor
                                End If
                            End If
                            ' Footer and header take BackgroundColor like the chart and the chart
                            ' area, and each needs its own section and style object to be present.
                            If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DFooter Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle Is Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle.BackColor1 = oColorSchema.BackgroundColor
                                Me.CPGraph2DSetting.CPGraph2DFooter.CPGraph2DStyle.BackColor2 = oColorSchema.BackgroundColor
                            End If
                            ' The header is coloured after the footer; neither depends on the
                            ' other, so either can be missing without affecting the other.
                            If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DHeader Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle Is Nothing Then
                                Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle.BackColor1 = oColorSchema.BackgroundColor
                                Me.CPGraph2DSetting.CPGraph2DHeader.CPGraph2DStyle.BackColor2 = oColorSchema.BackgroundColor
                            End If

                            ' The legend block covers two independent steps: the enabled flag,
                            ' which needs the legend property, and the colours, which need a
                            ' scheme and a legend style.
                            If Not Me.CPGraph2DSetting.CPGraph2DLegend Is Nothing Then
                                If Not Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty Is Nothing Then
                                    ' As in the template branch, the legend follows the stored
                                    ' ShowLegend flag.
                                    Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DLegendProperty.Enabled = ShowLegend
                                End If
                                If Not oColorSchema Is Nothing AndAlso Not Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle Is Nothing Then
                                    Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle.BackColor1 = oColorSchema.BackgroundColor
                                    Me.CPGraph2DSetting.CPGraph2DLegend.CPGraph2DStyle.BackColor2 = oColorSchema.BackgroundColor
                                End If
                            End If

                    End If
                End If
                ' Restores the flag once the chart block finishes without an exception.
                SaveCPGraph2DSetting = True
            End If

        Catch ex As Exception

        End Try
        ' This runs after the Try block whatever happened inside it. The flag therefore ends
        ' True even when an exception left the block before its own reset, and also when the
        ' chart element already existed and the flag was never cleared.
        SaveCPGraph2DSetting = True
    End Sub


#End Region


End Class
