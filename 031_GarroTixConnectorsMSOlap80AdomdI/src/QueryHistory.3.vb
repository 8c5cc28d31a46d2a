Imports System.Xml

Partial Public Class QueryHistory
	Inherits BaseObject
	Implements IQueryStatistics
	Implements IQueryTableStyle
	Implements IQueryDisplayMode
	Implements Server.ILocalization

#Region "Private procedures"
	Private Sub ReadQueryConfiguration()
		Try
			' Every element is created in Parent.QueryDocument because XmlDocument only lets a
			' node be appended to a tree owned by the same document. Each block runs only when
			' its element is Nothing, so settings already read from the file are kept. An
			' exception ends the pass silently, and the elements created before it stay
			' attached.
			If MyBase.mvarItemTableDisplayMode Is Nothing Then
				MyBase.mvarItemTableDisplayMode = Parent.QueryDocument.CreateElement("TableDisplayMode")
				' The default is copied from the parent's current mode when the element is
				' created. Later changes on the parent do not reach entries that already have
				' the element.
				MyBase.mvarItemTableDisplayMode.SetAttribute("value", Parent.QueryDisplayMode.ToString())
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemTableDisplayMode)
			End If

			If MyBase.mvarItemTableResultsDisplay Is Nothing Then
				MyBase.mvarItemTableResultsDisplay = Parent.QueryDocument.CreateElement("TableResultsDisplay")
				MyBase.mvarItemTableResultsDisplay.SetAttribute("value", Parent.QueryTableResultsMode.ToString())
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemTableResultsDisplay)
			End If

			If MyBase.mvarItemGraphType Is Nothing Then
				MyBase.mvarItemGraphType = Parent.QueryDocument.CreateElement("GraphType")
				' Unlike the other defaults, this value is fixed here rather than taken from
				' Parent.
				MyBase.mvarItemGraphType.SetAttribute("value", "2")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemGraphType)
			End If

			If MyBase.mvarItemQueryTableRowHeaderStyle Is Nothing Then
				MyBase.mvarItemQueryTableRowHeaderStyle = Parent.QueryDocument.CreateElement("TableRowHeaderStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableRowHeaderStyle)
				' The style text is stored as CDATA, so markup characters in it are kept
				' verbatim instead of being escaped.
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableRowHeaderStyle)
				MyBase.mvarItemQueryTableRowHeaderStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryTableColumnHeaderStyle Is Nothing Then
				MyBase.mvarItemQueryTableColumnHeaderStyle = Parent.QueryDocument.CreateElement("TableColumnHeaderStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableColumnHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableColumnHeaderStyle)
				MyBase.mvarItemQueryTableColumnHeaderStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
				MyBase.mvarItemQueryTableExtraRowHeaderStyle = Parent.QueryDocument.CreateElement("TableExtraRowHeaderStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableExtraRowHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableExtraRowHeaderStyle)
				MyBase.mvarItemQueryTableExtraRowHeaderStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
				MyBase.mvarItemQueryTableExtraColumnHeaderStyle = Parent.QueryDocument.CreateElement("TableExtraColumnHeaderStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableExtraColumnHeaderStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableExtraColumnHeaderStyle)
				MyBase.mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryTableDataStyle Is Nothing Then
				MyBase.mvarItemQueryTableDataStyle = Parent.QueryDocument.CreateElement("DataStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableDataStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableDataStyle)
				MyBase.mvarItemQueryTableDataStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryTableEmptyAreaStyle Is Nothing Then
				MyBase.mvarItemQueryTableEmptyAreaStyle = Parent.QueryDocument.CreateElement("EmptyArea")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableEmptyAreaStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryTableEmptyAreaStyle)
				MyBase.mvarItemQueryTableEmptyAreaStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQuerySumsRightStyle Is Nothing Then
				MyBase.mvarItemQuerySumsRightStyle = Parent.QueryDocument.CreateElement("QuerySumsRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQuerySumsRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsRightStyle)
				MyBase.mvarItemQuerySumsRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQuerySumsBottomStyle Is Nothing Then
				MyBase.mvarItemQuerySumsBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQuerySumsBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsBottomStyle)
				MyBase.mvarItemQuerySumsBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQuerySumsRightBottomStyle Is Nothing Then
				MyBase.mvarItemQuerySumsRightBottomStyle = Parent.QueryDocument.CreateElement("QuerySumsRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQuerySumsRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySumsRightBottomStyle)
				MyBase.mvarItemQuerySumsRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryPercentInSetRightStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSetRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSetRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetRightStyle)
				MyBase.mvarItemQueryPercentInSetRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryPercentInSetBottomStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSetBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSetBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetBottomStyle)
				MyBase.mvarItemQueryPercentInSetBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryPercentInSetRightBottomStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSetRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSetRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSetRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSetRightBottomStyle)
				MyBase.mvarItemQueryPercentInSetRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSeriesRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSeriesRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesRightStyle)
				MyBase.mvarItemQueryPercentInSeriesRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSeriesBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSeriesBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesBottomStyle)
				MyBase.mvarItemQueryPercentInSeriesBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
				MyBase.mvarItemQueryPercentInSeriesRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryPercentInSeriesRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryPercentInSeriesRightBottomStyle)
				MyBase.mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryMaxStyle Is Nothing Then
				MyBase.mvarItemQueryMaxStyle = Parent.QueryDocument.CreateElement("QueryMaxStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryMaxStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryMaxStyle)
				MyBase.mvarItemQueryMaxStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryMinStyle Is Nothing Then
				MyBase.mvarItemQueryMinStyle = Parent.QueryDocument.CreateElement("QueryMinStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryMinStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryMinStyle)
				MyBase.mvarItemQueryMinStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryAverageRightStyle Is Nothing Then
				MyBase.mvarItemQueryAverageRightStyle = Parent.QueryDocument.CreateElement("QueryAverageRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryAverageRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageRightStyle)
				MyBase.mvarItemQueryAverageRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryAverageBottomStyle Is Nothing Then
				MyBase.mvarItemQueryAverageBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryAverageBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageBottomStyle)
				MyBase.mvarItemQueryAverageBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryAverageRightBottomStyle Is Nothing Then
				MyBase.mvarItemQueryAverageRightBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryAverageRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryAverageRightBottomStyle)
				MyBase.mvarItemQueryAverageRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryRankRightStyle Is Nothing Then
				MyBase.mvarItemQueryRankRightStyle = Parent.QueryDocument.CreateElement("QueryRankRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryRankRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankRightStyle)
				MyBase.mvarItemQueryRankRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryRankBottomStyle Is Nothing Then
				MyBase.mvarItemQueryRankBottomStyle = Parent.QueryDocument.CreateElement("QueryRankBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryRankBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankBottomStyle)
				MyBase.mvarItemQueryRankBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryRankRightBottomStyle Is Nothing Then
				MyBase.mvarItemQueryRankRightBottomStyle = Parent.QueryDocument.CreateElement("QueryRankRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryRankRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryRankRightBottomStyle)
				MyBase.mvarItemQueryRankRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryDifferenceRightStyle Is Nothing Then
				MyBase.mvarItemQueryDifferenceRightStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryDifferenceRightStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceRightStyle)
				MyBase.mvarItemQueryDifferenceRightStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryDifferenceBottomStyle Is Nothing Then
				MyBase.mvarItemQueryDifferenceBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryDifferenceBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceBottomStyle)
				MyBase.mvarItemQueryDifferenceBottomStyle.AppendChild(cd)
			End If
			If MyBase.mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				MyBase.mvarItemQueryDifferenceRightBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryDifferenceRightBottomStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryDifferenceRightBottomStyle)
				MyBase.mvarItemQueryDifferenceRightBottomStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQuerySubtotalStyle Is Nothing Then
				MyBase.mvarItemQuerySubtotalStyle = Parent.QueryDocument.CreateElement("QuerySubtotalStyle")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQuerySubtotalStyle)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QuerySubtotalStyle)
				MyBase.mvarItemQuerySubtotalStyle.AppendChild(cd)
			End If

			If MyBase.mvarItemQueryStyleType_Table Is Nothing Then
				MyBase.mvarItemQueryStyleType_Table = Parent.QueryDocument.CreateElement("TableStyleType")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryStyleType_Table)
				Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(Parent.QueryStyleType_Table)
				MyBase.mvarItemQueryStyleType_Table.AppendChild(cd)
			End If


			If MyBase.mvarItemQueryTableRowHeaderLength Is Nothing Then
				MyBase.mvarItemQueryTableRowHeaderLength = Parent.QueryDocument.CreateElement("TableRowHeaderLength")
				MyBase.mvarItemQueryTableRowHeaderLength.SetAttribute("value", Parent.QueryTableRowHeaderLength.ToString)
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableRowHeaderLength)
			End If
			If MyBase.mvarItemQueryTableColumnHeaderLength Is Nothing Then
				MyBase.mvarItemQueryTableColumnHeaderLength = Parent.QueryDocument.CreateElement("TableColumnHeaderLength")
				MyBase.mvarItemQueryTableColumnHeaderLength.SetAttribute("value", Parent.QueryTableColumnHeaderLength.ToString)
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryTableColumnHeaderLength)
			End If

			' These container elements start empty and hold no default content.
			If MyBase.mvarItemQueryMeasuresStyle Is Nothing Then
				MyBase.mvarItemQueryMeasuresStyle = Parent.QueryDocument.CreateElement("QueryMeasuresStyles")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryMeasuresStyle)
			End If

			If MyBase.mvarItemQueryExceptionsStyle Is Nothing Then
				MyBase.mvarItemQueryExceptionsStyle = Parent.QueryDocument.CreateElement("QueryExceptionsStyles")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryExceptionsStyle)
			End If

			If MyBase.mvarItemQueryMembersStyle Is Nothing Then
				MyBase.mvarItemQueryMembersStyle = Parent.QueryDocument.CreateElement("QueryMembersStyles")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemQueryMembersStyle)
			End If

			If MyBase.mvarItemAkString Is Nothing Then
				MyBase.mvarItemAkString = Parent.QueryDocument.CreateElement("AkString")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemAkString)
			End If

			If MyBase.mvarItemTableOperationsListPacked Is Nothing Then
				MyBase.mvarItemTableOperationsListPacked = Parent.QueryDocument.CreateElement("TableOperationsListPacked")
				MyBase.mvarItemRoot.AppendChild(MyBase.mvarItemTableOperationsListPacked)
			End If

			' This field belongs to this class (Me), unlike the MyBase fields above, but its
			' element is still appended under the shared item root.
			If Me.mvarTableOperationsBaseMDX Is Nothing Then
				Me.mvarTableOperationsBaseMDX = Parent.QueryDocument.CreateElement("TableOperationsBaseMDX")
				MyBase.mvarItemRoot.AppendChild(Me.mvarTableOperationsBaseMDX)
			End If

		Catch ex As Exception

		End Try
	End Sub
	''' <summary>
	''' Picks the first free name of the form "CPH-n", counting up from 1. If CPH-1 and CPH-2
	''' are already taken, the name becomes CPH-3. Up to 100000 lookups are made before giving
	''' up.
	''' </summary>
	Private Sub GetItemName()
		Dim i As Integer = 1
		Do
			mvarItemName = "CPH-" & i.ToString
			If Parent.QueryHistories.CheckingExistingItem(mvarItemName) = True Then
			Else
				Exit Sub
			End If
			If i = 100000 Then
				mvarItemName = "CPH-" & GarroTix.Strings.GuidHelper.GetGUID(False, False)
			End If
			i += 1
		Loop Until i > 100000
		' Reached only after all 100000 numbered names are taken. The GUID name has no prefix
		' and is not checked against existing items.
		mvarItemName = GarroTix.Strings.GuidHelper.GetGUID(False, False)
	End Sub
#End Region

#Region "Public procedures"
	Public Function CreateXMLNode(MyMdxCommand As String) As Boolean
		Try
			' Reset first, so a True left by an earlier call cannot cause this entry to be
			' added to the collection.
			Me.mvarIsValidDocument = False
			' Both checks leave through Exit Try. The function then ends without a Return and
			' yields False.
			If Parent.QueryDocument Is Nothing Then
				Exit Try
			End If
			If Parent.QueryHistoriesNode Is Nothing Then
				Exit Try
			End If
			' A name is generated only when none is set. A name supplied by the caller is not
			' checked for duplicates here.
			If MyBase.mvarItemName = "" Then
				' An unnamed entry with no MDX text is rejected before any name is generated.
				If MyMdxCommand = "" Then
					Return False
				End If
				GetItemName()
				' Checks the whole item again after the name has been chosen. A match means
				' the entry is not created.
				If Parent.QueryHistories.CheckingExistingItem(Me) Then
					Return False
				End If
			End If
			MyBase.mvarItemRoot = Parent.QueryDocument.CreateElement("QueryInternalQuery")
			MyBase.mvarItemRoot.SetAttribute("name", MyBase.mvarItemName)
			MyBase.mvarItemRoot.SetAttribute("description", MyBase.mvarItemDescription)
			' The root goes into the shared history node before its children are built. Every
			' later AppendChild therefore changes the live document that is saved below.
			Parent.QueryHistoriesNode.AppendChild(MyBase.mvarItemRoot)

			Dim xnodeDrill As XmlElement = Parent.QueryDocument.CreateElement("DrillType")
			xnodeDrill.SetAttribute("value", MyBase.mvarInternalDrillType.ToString())
			MyBase.mvarItemRoot.AppendChild(xnodeDrill)

			Dim xnodeMDX As XmlElement = Parent.QueryDocument.CreateElement("MdxCommand")
			MyBase.mvarItemRoot.AppendChild(xnodeMDX)
			Dim cd As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(MyMdxCommand)
			xnodeMDX.AppendChild(cd)


			' Base64 keeps the serialized exceptions as plain text; its alphabet has no ']' or
			' '>', so the CDATA section below can never contain its own closing marker "]]>".
			Dim xxReturnString As String = GarroTix.Utility.Poly.ObjectToBase64(Me.QueryExceptions)
			Dim xnodeException As XmlElement = Parent.QueryDocument.CreateElement("QueryExceptionsEx")
			MyBase.mvarItemRoot.AppendChild(xnodeException)

			Dim cd2 As XmlCDataSection = Parent.QueryDocument.CreateCDataSection(xxReturnString)
			xnodeException.AppendChild(cd2)


			' This saves the whole shared document and ignores the result. The entry is
			' written to the file even if it is later judged invalid.
			Me.SaveDocument()
			InitialiseDocument()

			' Only entries whose flag is True after initialisation are added to
			' Parent.QueryHistories.
			If mvarIsValidDocument = True Then
				Parent.QueryHistories.Add(Me)
			End If

			Return MyBase.mvarIsValidDocument

		Catch ex As Exception

		End Try
	End Function
	''' <summary>
	''' Writes the whole shared document, including every other history entry, not just this
	''' one. Any exception, such as an unwritable file, becomes False rather than being thrown.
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
	''' The timing values below are held in memory only. Setting them writes nothing to the XML
	''' document.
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

	Public Property QueryTableRowHeaderLength() As Integer
		Get
			' Only the first attribute is read, and it must be named "value". A missing
			' element, no attributes, another first attribute, or blank text all give 0.
			If MyBase.mvarItemQueryTableRowHeaderLength Is Nothing Then Return 0
			If MyBase.mvarItemQueryTableRowHeaderLength.Attributes.Count <= 0 Then Return 0
			If MyBase.mvarItemQueryTableRowHeaderLength.Attributes(0).Name <> "value" Then Return 0
			If MyBase.mvarItemQueryTableRowHeaderLength.Attributes(0).Value Is Nothing Then Return 0
			If MyBase.mvarItemQueryTableRowHeaderLength.Attributes(0).Value.Trim = "" Then Return 0
			Try
				' CInt parses and rounds, so "12.6" gives 13 and "12.5" gives 12 (banker's
				' rounding). Text that is not numeric, or that lies outside the Integer range
				' such as "3000000000", throws and is mapped to 0.
				Return CInt(MyBase.mvarItemQueryTableRowHeaderLength.Attributes(0).Value)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal value As Integer)
			' Needs the element from ReadQueryConfiguration; when it is Nothing this line
			' throws NullReferenceException. SetAttribute replaces an existing "value"
			' attribute in place, so it is still the first one the getter reads.
			MyBase.mvarItemQueryTableRowHeaderLength.SetAttribute("value", value.ToString)
			' Every assignment saves the whole document to disk. Unlike SaveDocument, save
			' errors are not caught and reach the caller.
			Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
		End Set
	End Property
	Public Property QueryTableColumnHeaderLength() As Integer
		Get
			' Same rules as the row header length: only a first attribute named "value" with
			' numeric text counts, and anything else gives 0.
			If MyBase.mvarItemQueryTableColumnHeaderLength Is Nothing Then Return 0
			If MyBase.mvarItemQueryTableColumnHeaderLength.Attributes.Count <= 0 Then Return 0
			If MyBase.mvarItemQueryTableColumnHeaderLength.Attributes(0).Name <> "value" Then Return 0
			If MyBase.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value Is Nothing Then Return 0
			If MyBase.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value.Trim = "" Then Return 0
			Try
				Return CInt(MyBase.mvarItemQueryTableColumnHeaderLength.Attributes(0).Value)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal value As Integer)
			' Needs the element from ReadQueryConfiguration, and each assignment saves the
			' whole document, with save errors passed on to the caller.
			MyBase.mvarItemQueryTableColumnHeaderLength.SetAttribute("value", value.ToString)
			Me.Parent.QueryDocument.Save(Me.Parent.ItemFile)
		End Set
	End Property

#End Region

End Class
