' Builds and persists one saved-query entry inside the parent's shared XML QueryDocument and
' exposes that entry's settings and timings as properties. CreateXMLNode names a new entry if
' needed, appends a QueryInternalQuery element under Parent.QueryHistoriesNode holding the drill
' type, the MDX text and the serialized exceptions, saves the whole document to Parent.ItemFile,
' then runs InitialiseDocument and adds itself to Parent.QueryHistories only if
' mvarIsValidDocument is True afterwards. ReadQueryConfiguration fills in missing configuration
' children of mvarItemRoot from the parent's current settings, so mvarItemRoot must be set before
' it runs. The timing properties live only in memory, while the header-length properties read and
' write XML attributes and save the file on every write.
Imports System.Xml

Partial Public Class QueryHistory
	Inherits BaseObject
	Implements IQueryStatistics
	Implements IQueryTableStyle
	Implements IQueryDisplayMode
	Implements Server.ILocalization

#Region "Private procedures"
	''' <summary>
	''' Only elements whose field is still Nothing are created, so elements already held are left
	''' untouched and a second call adds nothing. New elements are seeded from the matching Parent
	''' setting and appended to mvarItemRoot. If mvarItemRoot is Nothing, the first AppendChild
	''' throws and the empty Catch ends the method silently. Any exception partway through leaves
	''' the earlier elements appended and every later field still Nothing.
	''' </summary>
	Private Sub ReadQueryConfiguration()
		Try
			If Me.mvarItemTableDisplayMode Is Nothing Then
				Me.mvarItemTableDisplayMode = Parent.QueryDocument.CreateElement("TableDisplayMode")
				' The display mode is stored as the written name from
				' QueryContext.DisplayModeNames rather than as the raw Parent.QueryDisplayMode
				' value.
				Me.mvarItemTableDisplayMode.SetAttribute("value", QueryContext.DisplayModeNames.WrittenName(Parent.QueryDisplayMode))
				Me.mvarItemRoot.AppendChild(Me.mvarItemTableDisplayMode)
			End If

			If Me.mvarItemTableResultsDisplay Is Nothing Then
				Me.mvarItemTableResultsDisplay = Parent.QueryDocument.CreateElement("TableResultsDisplay")
				Me.mvarItemTableResultsDisplay.SetAttribute("value", QueryContext.GridResultsModeNames.WrittenName(Parent.QueryTableResultsMode))
				Me.mvarItemRoot.AppendChild(Me.mvarItemTableResultsDisplay)
			End If

			If Me.mvarItemGraphType Is Nothing Then
				Me.mvarItemGraphType = Parent.QueryDocument.CreateElement("GraphType")
				' Unlike the other settings, the graph type is seeded with a fixed literal and not
				' taken from Parent.
				Me.mvarItemGraphType.SetAttribute("value", "2")
				Me.mvarItemRoot.AppendChild(Me.mvarItemGraphType)
			End If

			' Each style setting is stored as a CDATA child, not as an attribute, so style text
			' containing markup characters is kept literally without escaping. Appending the
			' element before adding the CDATA gives the same tree as the reverse order.
			If Me.mvarItemQueryTableRowHeaderStyle Is Nothing Then
				Me.mvarItemQueryTableRowHeaderStyle = Parent.QueryDocument.CreateElement("TableRowHeaderStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableRowHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableRowHeaderStyle)
				Me.mvarItemQueryTableRowHeaderStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryTableColumnHeaderStyle Is Nothing Then
				Me.mvarItemQueryTableColumnHeaderStyle = Parent.QueryDocument.CreateElement("TableColumnHeaderStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableColumnHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableColumnHeaderStyle)
				Me.mvarItemQueryTableColumnHeaderStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
				Me.mvarItemQueryTableExtraRowHeaderStyle = Parent.QueryDocument.CreateElement("TableExtraRowHeaderStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableExtraRowHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableExtraRowHeaderStyle)
				Me.mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
				Me.mvarItemQueryTableExtraColumnHeaderStyle = Parent.QueryDocument.CreateElement("TableExtraColumnHeaderStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableExtraColumnHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableExtraColumnHeaderStyle)
				Me.mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryTableDataStyle Is Nothing Then
				Me.mvarItemQueryTableDataStyle = Parent.QueryDocument.CreateElement("DataStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableDataStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableDataStyle)
				Me.mvarItemQueryTableDataStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryTableEmptyAreaStyle Is Nothing Then
				Me.mvarItemQueryTableEmptyAreaStyle = Parent.QueryDocument.CreateElement("EmptyArea")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableEmptyAreaStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableEmptyAreaStyle)
				Me.mvarItemQueryTableEmptyAreaStyle.AppendChild(cd)
			End If

			' The sums, percent-in-set, percent-in-series, average, rank and difference styles
			' follow the same pattern, with one element each for the right, bottom and
			' right-bottom positions. Max, min and subtotal have a single element each.
			If Me.mvarItemQuerySumsRightStyle Is Nothing Then
				Me.mvarItemQuerySumsRightStyle = Parent.QueryDocument.CreateElement("QuerySumsRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQuerySumsRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsRightStyle)
				Me.mvarItemQuerySumsRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQuerySumsBottomStyle Is Nothing Then
				Me.mvarItemQuerySumsBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQuerySumsBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsBottomStyle)
				Me.mvarItemQuerySumsBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQuerySumsRightBottomStyle Is Nothing Then
				Me.mvarItemQuerySumsRightBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQuerySumsRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsRightBottomStyle)
				Me.mvarItemQuerySumsRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryPercentInSetRightStyle Is Nothing Then
				Me.mvarItemQueryPercentInSetRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSetRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetRightStyle)
				Me.mvarItemQueryPercentInSetRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryPercentInSetBottomStyle Is Nothing Then
				Me.mvarItemQueryPercentInSetBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSetBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetBottomStyle)
				Me.mvarItemQueryPercentInSetBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
				Me.mvarItemQueryPercentInSetRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSetRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetRightBottomStyle)
				Me.mvarItemQueryPercentInSetRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
				Me.mvarItemQueryPercentInSeriesRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSeriesRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesRightStyle)
				Me.mvarItemQueryPercentInSeriesRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
				Me.mvarItemQueryPercentInSeriesBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSeriesBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesBottomStyle)
				Me.mvarItemQueryPercentInSeriesBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
				Me.mvarItemQueryPercentInSeriesRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryPercentInSeriesRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesRightBottomStyle)
				Me.mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryMaxStyle Is Nothing Then
				Me.mvarItemQueryMaxStyle = Parent.QueryDocument.CreateElement("QueryMaxStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryMaxStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryMaxStyle)
				Me.mvarItemQueryMaxStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryMinStyle Is Nothing Then
				Me.mvarItemQueryMinStyle = Parent.QueryDocument.CreateElement("QueryMinStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryMinStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryMinStyle)
				Me.mvarItemQueryMinStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryAverageRightStyle Is Nothing Then
				Me.mvarItemQueryAverageRightStyle = Parent.QueryDocument.CreateElement("QueryAverageRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryAverageRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageRightStyle)
				Me.mvarItemQueryAverageRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryAverageBottomStyle Is Nothing Then
				Me.mvarItemQueryAverageBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryAverageBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageBottomStyle)
				Me.mvarItemQueryAverageBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryAverageRightBottomStyle Is Nothing Then
				Me.mvarItemQueryAverageRightBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryAverageRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageRightBottomStyle)
				Me.mvarItemQueryAverageRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryRankRightStyle Is Nothing Then
				Me.mvarItemQueryRankRightStyle = Parent.QueryDocument.CreateElement("QueryRankRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryRankRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankRightStyle)
				Me.mvarItemQueryRankRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryRankBottomStyle Is Nothing Then
				Me.mvarItemQueryRankBottomStyle = Parent.QueryDocument.CreateElement("QueryRankBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryRankBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankBottomStyle)
				Me.mvarItemQueryRankBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryRankRightBottomStyle Is Nothing Then
				Me.mvarItemQueryRankRightBottomStyle = Parent.QueryDocument.CreateElement("QueryRankRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryRankRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankRightBottomStyle)
				Me.mvarItemQueryRankRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQueryDifferenceRightStyle Is Nothing Then
				Me.mvarItemQueryDifferenceRightStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryDifferenceRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceRightStyle)
				Me.mvarItemQueryDifferenceRightStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryDifferenceBottomStyle Is Nothing Then
				Me.mvarItemQueryDifferenceBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryDifferenceBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceBottomStyle)
				Me.mvarItemQueryDifferenceBottomStyle.AppendChild(cd)
			End If
			If Me.mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				Me.mvarItemQueryDifferenceRightBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryDifferenceRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceRightBottomStyle)
				Me.mvarItemQueryDifferenceRightBottomStyle.AppendChild(cd)
			End If

			If Me.mvarItemQuerySubtotalStyle Is Nothing Then
				Me.mvarItemQuerySubtotalStyle = Parent.QueryDocument.CreateElement("QuerySubtotalStyle")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQuerySubtotalStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySubtotalStyle)
				Me.mvarItemQuerySubtotalStyle.AppendChild(cd)
			End If

			' The table style type is stored as CDATA, the same way as the style strings above.
			If Me.mvarItemQueryStyleType_Table Is Nothing Then
				Me.mvarItemQueryStyleType_Table = Parent.QueryDocument.CreateElement("TableStyleType")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryStyleType_Table)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryStyleType_Table)
				Me.mvarItemQueryStyleType_Table.AppendChild(cd)
			End If


			' The header lengths are stored as integer text in a "value" attribute. That attribute
			' is the only one the element has, which is what the QueryTableRowHeaderLength and
			' QueryTableColumnHeaderLength getters depend on when they check Attributes(0).
			If Me.mvarItemQueryTableRowHeaderLength Is Nothing Then
				Me.mvarItemQueryTableRowHeaderLength = Parent.QueryDocument.CreateElement("TableRowHeaderLength")
				Me.mvarItemQueryTableRowHeaderLength.SetAttribute("value", Parent.QueryTableRowHeaderLength.ToString)
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableRowHeaderLength)
			End If
			If Me.mvarItemQueryTableColumnHeaderLength Is Nothing Then
				Me.mvarItemQueryTableColumnHeaderLength = Parent.QueryDocument.CreateElement("TableColumnHeaderLength")
				Me.mvarItemQueryTableColumnHeaderLength.SetAttribute("value", Parent.QueryTableColumnHeaderLength.ToString)
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryTableColumnHeaderLength)
			End If

			' The measures, exceptions and members style containers, AkString and the two
			' table-operations elements are created empty. No content is written into them here.
			If Me.mvarItemQueryMeasuresStyle Is Nothing Then
				Me.mvarItemQueryMeasuresStyle = Parent.QueryDocument.CreateElement("QueryMeasuresStyles")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryMeasuresStyle)
			End If

			If Me.mvarItemQueryExceptionsStyle Is Nothing Then
				Me.mvarItemQueryExceptionsStyle = Parent.QueryDocument.CreateElement("QueryExceptionsStyles")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryExceptionsStyle)
			End If

			If Me.mvarItemQueryMembersStyle Is Nothing Then
				Me.mvarItemQueryMembersStyle = Parent.QueryDocument.CreateElement("QueryMembersStyles")
				Me.mvarItemRoot.AppendChild(Me.mvarItemQueryMembersStyle)
			End If

			If Me.mvarItemAkString Is Nothing Then
				Me.mvarItemAkString = Parent.QueryDocument.CreateElement("AkString")
				Me.mvarItemRoot.AppendChild(Me.mvarItemAkString)
			End If

			If Me.mvarItemTableOperationsListPacked Is Nothing Then
				Me.mvarItemTableOperationsListPacked = Parent.QueryDocument.CreateElement("TableOperationsListPacked")
				Me.mvarItemRoot.AppendChild(Me.mvarItemTableOperationsListPacked)
			End If

			If Me.mvarTableOperationsBaseMDX Is Nothing Then
				Me.mvarTableOperationsBaseMDX = Parent.QueryDocument.CreateElement("TableOperationsBaseMDX")
				Me.mvarItemRoot.AppendChild(Me.mvarTableOperationsBaseMDX)
			End If

		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Picks the first free name of the form "CPH-n", counting n up from 1 and asking
	''' Parent.QueryHistories whether each candidate is taken. For example, if CPH-1 and CPH-2
	''' exist, the third pass sets CPH-3 and exits.
	''' </summary>
	Private Sub GetItemName()
		Dim i As Integer = 1
		Do
			mvarItemName = "CPH-" & i.ToString
			' The empty Then branch means a taken name simply moves on to the next number. A free
			' name leaves the method with mvarItemName already set.
			If Parent.QueryHistories.CheckingExistingItem(mvarItemName) = True Then
			Else
				Exit Sub
			End If
			If i = 100000 Then
				mvarItemName = "CPH-" & GarroTix.Strings.GuidHelper.GetGUID(False, False)
			End If
			i += 1
		Loop Until i > 100000
		' Reached only when all 100000 numbered names are taken. The final name is then a plain
		' GUID with no "CPH-" prefix.
		mvarItemName = GarroTix.Strings.GuidHelper.GetGUID(False, False)
	End Sub
#End Region

#Region "Public procedures"
	''' <summary>
	''' Returns False without touching the document when Parent.QueryDocument or
	''' Parent.QueryHistoriesNode is Nothing. Exit Try falls through to End Function, which returns
	''' the Boolean default of False, and a swallowed exception gives False the same way.
	''' </summary>
	Public Function CreateXMLNode(MyMdxCommand As String) As Boolean
		Try
			' Resetting the flag first makes the final result depend only on what
			' InitialiseDocument leaves in mvarIsValidDocument, not on an earlier call.
			Me.mvarIsValidDocument = False
			If Parent.QueryDocument Is Nothing Then
				Exit Try
			End If
			If Parent.QueryHistoriesNode Is Nothing Then
				Exit Try
			End If
			' An unnamed entry must have MDX text and gets a generated name. An entry that already
			' has a name skips both checks, so an empty command is accepted for it.
			If Me.mvarItemName = "" Then
				If MyMdxCommand = "" Then
					Return False
				End If
				GetItemName()
				' Refuses an object already held in the collection, so the same instance is never
				' written or added twice.
				If Parent.QueryHistories.CheckingExistingItem(Me) Then
					Return False
				End If
			End If
			' A fresh root element is created on every call even if mvarItemRoot was already set.
			' Name and description become attributes so entries can be told apart in the file.
			Me.mvarItemRoot = Parent.QueryDocument.CreateElement("QueryInternalQuery")
			Me.mvarItemRoot.SetAttribute("name", Me.mvarItemName)
			Me.mvarItemRoot.SetAttribute("description", Me.mvarItemDescription)
			Parent.QueryHistoriesNode.AppendChild(Me.mvarItemRoot)

			Dim xnodeDrill As XmlElement = Parent.QueryDocument.CreateElement("DrillType")
			' The drill type is written with ToString, so the file holds its text form rather than
			' a number chosen here.
			xnodeDrill.SetAttribute("value", Me.mvarInternalDrillType.ToString())
			Me.mvarItemRoot.AppendChild(xnodeDrill)

			Dim xnodeMDX As XmlElement = Parent.QueryDocument.CreateElement("MdxCommand")
			Me.mvarItemRoot.AppendChild(xnodeMDX)
			' CDATA keeps MDX characters such as brackets, ampersands and angle brackets verbatim
			' in the file.
			Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(MyMdxCommand)
			xnodeMDX.AppendChild(cd)


			' QueryExceptions is serialized to a Base64 string by
			' GarroTix.Utility.Poly.ObjectToBase64 and stored as CDATA in QueryExceptionsEx, so
			' the object can be kept as text in the XML.
			Dim xxReturnString As String = GarroTix.Utility.Poly.ObjectToBase64(Me.QueryExceptions)
			Dim xnodeException As XmlElement = Parent.QueryDocument.CreateElement("QueryExceptionsEx")
			Me.mvarItemRoot.AppendChild(xnodeException)

			Dim cd2 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(xxReturnString)
			xnodeException.AppendChild(cd2)


			' The Boolean from SaveDocument is not checked. InitialiseDocument runs whether or not
			' the file was written.
			Me.SaveDocument()
			InitialiseDocument()

			' Registration with the parent's collection happens only after the document is judged
			' valid, so a rejected entry stays appended in the XML but is not listed in
			' QueryHistories.
			If mvarIsValidDocument = True Then
				Parent.QueryHistories.Add(Me)
			End If

			Return Me.mvarIsValidDocument

		Catch ex As Exception

		End Try
	End Function
	''' <summary>
	''' Writes the entire parent document, not just this entry, to Parent.ItemFile. Any failure,
	''' including a Nothing document or an unwritable path, is turned into False instead of an
	''' exception.
	''' </summary>
	Public Function SaveDocument() As Boolean
		Try
			Parent.QueryDocument.Save(Parent.ItemFile)
			Return True
		Catch ex As Exception
			Return False
		End Try
	End Function


	''' <summary>
	''' Timings are kept only in fields and are not written to the XML. Each setter blanks
	''' mvarShortTooltip, so a tooltip text built from the old timings is not kept.
	''' </summary>
	Public Property QueryDisplayTime() As Double Implements IQueryStatistics.QueryDisplayTime
		Get
			Return (mvarQueryDisplayTime)
		End Get
		Set(ByVal value As Double)
			mvarQueryDisplayTime = value
			mvarShortTooltip = "" 'ReloadinToolTip
		End Set
	End Property
	Public Property QueryExecutionTime() As Double Implements IQueryStatistics.QueryExecutionTime
		Get
			Return (mvarQueryExecutionTime)
		End Get
		Set(ByVal value As Double)
			mvarQueryExecutionTime = value
			mvarShortTooltip = "" 'ReloadinToolTip
		End Set
	End Property
	Public Property QueryParseTime() As Double Implements IQueryStatistics.QueryParseTime
		Get
			Return (mvarQueryParseTime)
		End Get
		Set(ByVal value As Double)
			mvarQueryParseTime = value
			mvarShortTooltip = "" 'ReloadinToolTip
		End Set
	End Property
	Public Property QueryPrepareDataTime() As Double Implements IQueryStatistics.QueryPrepareDataTime
		Get
			Return (mvarQueryPrepareDataTime)
		End Get
		Set(ByVal value As Double)
			mvarQueryPrepareDataTime = value
			mvarShortTooltip = "" 'ReloadinToolTip
		End Set
	End Property
	Public Property QueryPrepareGridTime() As Double Implements IQueryStatistics.QueryPrepareGridTime
		Get
			Return (mvarQueryPrepareGridTime)
		End Get
		Set(ByVal value As Double)
			mvarQueryPrepareGridTime = value
			mvarShortTooltip = "" 'ReloadinToolTip
		End Set
	End Property

	''' <summary>
	''' Returns 0 whenever the value cannot be read: no element, no attributes, a first attribute
	''' not named "value", a blank value, or text CInt cannot convert. For example, value="12" gives
	''' 12, value="  " gives 0 and value="abc" gives 0 through the Catch.
	''' </summary>
	Public Property QueryTableRowHeaderLength() As Integer Implements IQueryTableStyle.QueryTableRowHeaderLength
		Get
			If Me.mvarItemQueryTableRowHeaderLength Is Nothing Then Return 0
			If Me.mvarItemQueryTableRowHeaderLength.Attributes.Count <= 0 Then Return 0
			' Only the first attribute is examined, so a "value" attribute placed after another
			' attribute reads as 0.
			If Me.mvarItemQueryTableRowHeaderLength.Attributes(0).Name <> "value" Then Return 0
			If Me.mvarItemQueryTableRowHeaderLength.Attributes(0).Value Is Nothing Then Return 0
			If Me.mvarItemQueryTableRowHeaderLength.Attributes(0).Value.Trim = "" Then Return 0
			Try
				Return CInt(Me.mvarItemQueryTableRowHeaderLength.Attributes(0).Value)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal value As Integer)
			' Requires the element to exist already; with a Nothing field this throws.
			' SetAttribute replaces an existing "value" in place. The document is saved
			' immediately, and save errors propagate here, unlike SaveDocument, which returns
			' False.
			Me.mvarItemQueryTableRowHeaderLength.SetAttribute("value", value.ToString)
			Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
		End Set
	End Property
	''' <summary>
	''' Follows the same read rules and zero fallbacks as QueryTableRowHeaderLength, applied to the
	''' column header element.
	''' </summary>
	Public Property QueryTableColumnHeaderLength() As Integer Implements IQueryTableStyle.QueryTableColumnHeaderLength
		Get
			If Me.mvarItemQueryTableColumnHeaderLength Is Nothing Then Return 0
			If Me.mvarItemQueryTableColumnHeaderLength.Attributes.Count <= 0 Then Return 0
			If Me.mvarItemQueryTableColumnHeaderLength.Attributes(0).Name <> "value" Then Return 0
			If Me.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value Is Nothing Then Return 0
			If Me.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value.Trim = "" Then Return 0
			Try
				Return CInt(Me.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal value As Integer)
			' Requires the element to exist already, and every assignment rewrites the whole file
			' to Parent.ItemFile. Save errors propagate to the caller.
			Me.mvarItemQueryTableColumnHeaderLength.SetAttribute("value", value.ToString)
			Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
		End Set
	End Property

#End Region

End Class
