' Stores a query item's table style strings, such as subtotal, average, difference, min, max and
' percent-in-series styles, as CDATA text inside child elements of the item's root XML element,
' and writes every change to disk at once. Each property is paired with a cached element field
' that is Nothing until the element is known. The getters only read that cached element and return
' an empty string when anything is missing. The setters create the element on first use under
' mvarItemRoot, add or overwrite its CDATA child, and then save the whole Parent.QueryDocument to
' Parent.ItemFile. Any setter needs Parent.QueryDocument, Parent.ItemFile and mvarItemRoot to be
' set first, while the getters work without them.
Imports System.IO.Directory
Imports System.Windows.Forms
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.Licensing
Imports GarroTix.Orion



Partial Public Class QueryHistory
	Inherits BaseObject
	Implements IQueryStatistics
	Implements IQueryTableStyle
	Implements IQueryDisplayMode
	Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region " API Members "

#Region " Query Statistics "
#Region " IQueryStatistics "
#End Region

#End Region

#Region " IQueryTableStyle "

	''' <summary>
	''' Shared pattern for every style property below: the getter returns the trimmed text of the
	''' element's first child only when that child is a CDATA section, and the setter creates the
	''' element, adds the CDATA, or overwrites it, then persists.
	''' </summary>
	Public Property QuerySubtotalStyle() As String Implements IQueryTableStyle.QuerySubtotalStyle
		Get
			' The empty string is the fallback for every case that has nothing to read: no
			' element, no child nodes, or a first child that is not CDATA.
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQuerySubtotalStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQuerySubtotalStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				' The comparison uses the exact runtime type name, so only a true XmlCDataSection
				' passes, and the implicit cast to XmlCDataSection on the next line cannot fail.
				xmlcdsSection = mvarItemQuerySubtotalStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			' Trim applies only to what is returned; the stored CDATA keeps its spaces, so a
			' stored value of "  bold  " reads back as "bold".
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			' The first write for this style has no element yet, so the element is built here and
			' kept in the field; later writes take the other branches.
			If mvarItemQuerySubtotalStyle Is Nothing Then
				'Need to create an item
				mvarItemQuerySubtotalStyle = Parent.QueryDocument.CreateElement("QuerySubtotalStyle")
				' AppendChild places the new element after the root's existing children, so the
				' style elements appear in the file in the order they were first set.
				mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)

				' Both nodes are made by Parent.QueryDocument because XmlDocument refuses to
				' append nodes that belong to a different document.
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQuerySubtotalStyle.AppendChild(xmlcdsSection)

				' Save writes the whole document, not just this element, so every pending
				' in-memory change to Parent.QueryDocument reaches Parent.ItemFile here.
				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQuerySubtotalStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQuerySubtotalStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQuerySubtotalStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQuerySubtotalStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same read and write rules as QuerySubtotalStyle, kept in a QueryAverageBottomStyle element.
	''' </summary>
	Public Property QueryAverageBottomStyle() As String Implements IQueryTableStyle.QueryAverageBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryAverageBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
				' An element loaded as an empty tag, for example a self-closing
				' QueryAverageBottomStyle element, ends here and reads as "".
				Return strReturn
			ElseIf mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryAverageBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryAverageBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryAverageBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0) Then
				' The element exists but is empty, so only the CDATA is added and the cached
				' element reference stays the same node already in the tree.
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryAverageBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryAverageBottomStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryAverageRightBottomStyle element directly under the item root.
	''' </summary>
	Public Property QueryAverageRightBottomStyle() As String Implements IQueryTableStyle.QueryAverageRightBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				' Only the first child node is looked at; with two CDATA sections inside the
				' element, the second one is never read or written.
				xmlcdsSection = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryAverageRightBottomStyle = Parent.QueryDocument.CreateElement("QueryAverageRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryAverageRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryAverageRightBottomStyle.ChildNodes(0)
				' Overwriting the existing section's Value keeps its position in the tree, so no
				' new node is created and the child count stays at 1.
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryAverageRightStyle element.
	''' </summary>
	Public Property QueryAverageRightStyle() As String Implements IQueryTableStyle.QueryAverageRightStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryAverageRightStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryAverageRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryAverageRightStyle.ChildNodes(0)
				' A first child that is plain text, as in an element holding unwrapped text, skips
				' this branch, so the getter returns "" even though the element has content.
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryAverageRightStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryAverageRightStyle = Parent.QueryDocument.CreateElement("QueryAverageRightStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryAverageRightStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryAverageRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryAverageRightStyle.ChildNodes(0)
				' The setter checks the first child the same way: if it is plain text or another
				' node type, none of the three branches runs, so nothing is changed and nothing is
				' saved.
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryDifferenceBottomStyle element.
	''' </summary>
	Public Property QueryDifferenceBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			' Round trip example: setting " red " stores " red " in the CDATA, and this line
			' returns "red", so reading a value back can differ from what was written.
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryDifferenceBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryDifferenceBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceBottomStyle.ChildNodes(0)
				' Assigning Value replaces the whole text of the section; it does not append to
				' the old style.
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryDifferenceRightBottomStyle element.
	''' </summary>
	Public Property QueryDifferenceRightBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceRightBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryDifferenceRightBottomStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)

				' Inside CDATA, characters such as < and & are kept as written, so a style
				' fragment containing markup needs no escaping before it is passed in.
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceRightBottomStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryDifferenceRightStyle element.
	''' </summary>
	Public Property QueryDifferenceRightStyle() As String Implements IQueryTableStyle.QueryDifferenceRightStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryDifferenceRightStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryDifferenceRightStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryDifferenceRightStyle = Parent.QueryDocument.CreateElement("QueryDifferenceRightStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryDifferenceRightStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryDifferenceRightStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryDifferenceRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryDifferenceRightStyle.ChildNodes(0)
				' The in-memory node changes before Save runs, so if Save throws, for example on a
				' locked or read-only ItemFile, the document in memory already holds the new value
				' while the file still has the old one.
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryMaxStyle element.
	''' </summary>
	Public Property QueryMaxStyle() As String Implements IQueryTableStyle.QueryMaxStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryMaxStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryMaxStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryMaxStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryMaxStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryMaxStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryMaxStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryMaxStyle = Parent.QueryDocument.CreateElement("QueryMaxStyle")
				mvarItemRoot.AppendChild(mvarItemQueryMaxStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryMaxStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryMaxStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryMaxStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryMaxStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryMaxStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryMaxStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryMinStyle element.
	''' </summary>
	Public Property QueryMinStyle() As String Implements IQueryTableStyle.QueryMinStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryMinStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryMinStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryMinStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryMinStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryMinStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryMinStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryMinStyle = Parent.QueryDocument.CreateElement("QueryMinStyle")
				mvarItemRoot.AppendChild(mvarItemQueryMinStyle)

				' Setting "" still creates a CDATA section, so the element then has one child and
				' later gets take the CDATA branch, returning "" from the section itself rather
				' than from the fallback.
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryMinStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryMinStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryMinStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryMinStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryMinStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryMinStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryPercentInSeriesBottomStyle element.
	''' </summary>
	Public Property QueryPercentInSeriesBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			' Trace: the first set with the field at Nothing goes through this branch and saves; a
			' second set finds the cached element with one CDATA child and goes to the overwrite
			' branch, which also saves.
			If mvarItemQueryPercentInSeriesBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryPercentInSeriesBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesBottomStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryPercentInSeriesBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryPercentInSeriesBottomStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesBottomStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryPercentInSeriesRightBottomStyle element.
	''' </summary>
	Public Property QueryPercentInSeriesRightBottomStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesRightBottomStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			' A stored value made only of spaces, such as "   ", comes back as "" after Trim, the
			' same result as a missing element.
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryPercentInSeriesRightBottomStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryPercentInSeriesRightBottomStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightBottomStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesRightBottomStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesRightBottomStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property

	''' <summary>
	''' Same pattern for a QueryPercentInSeriesRightStyle element.
	''' </summary>
	Public Property QueryPercentInSeriesRightStyle() As String Implements IQueryTableStyle.QueryPercentInSeriesRightStyle
		Get
			Dim strReturn As String = ""
			Dim xmlcdsSection As XmlCDataSection
			If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0 Then
				Return strReturn
			ElseIf mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
				strReturn = xmlcdsSection.Value
			End If
			Return strReturn.Trim
		End Get
		Set(ByVal Value As String)
			Dim xmlcdsSection As XmlCDataSection

			If mvarItemQueryPercentInSeriesRightStyle Is Nothing Then
				'Need to create an item
				mvarItemQueryPercentInSeriesRightStyle = Parent.QueryDocument.CreateElement("QueryPercentInSeriesRightStyle")
				mvarItemRoot.AppendChild(mvarItemQueryPercentInSeriesRightStyle)

				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf (mvarItemQueryPercentInSeriesRightStyle.ChildNodes Is Nothing) Or _
			 (mvarItemQueryPercentInSeriesRightStyle.ChildNodes.Count <= 0) Then
				xmlcdsSection = Parent.QueryDocument.CreateCDataSection(Value)
				mvarItemQueryPercentInSeriesRightStyle.AppendChild(xmlcdsSection)

				Parent.QueryDocument.Save(Parent.ItemFile)

			ElseIf mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
				xmlcdsSection = mvarItemQueryPercentInSeriesRightStyle.ChildNodes(0)
				xmlcdsSection.Value = Value

				' Every setter in this region saves on its own, so assigning all twelve style
				' properties in a row rewrites Parent.ItemFile twelve times.
				Parent.QueryDocument.Save(Parent.ItemFile)
			End If
		End Set
	End Property
#End Region


#End Region

End Class
