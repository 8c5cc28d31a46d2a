' Holds the settings of a query object: its MDX command text with parameterised and default
' variants, links to its solution and cube, parameter and history collections built from XML child
' elements, timing statistics, and table-style settings kept in an XML document. Assigning
' ItemRoot starts initialisation. After that, the collection getters fill themselves from their
' XML nodes only while they are empty. Each table-style setter creates its element under
' mvarItemRoot on first use and saves mvarQueryDocument to mvarItemFile on every change, so the
' document, root element and file path must all be set before any style setter runs. Every timing
' setter also clears mvarShortTooltip.
Option Strict On
Option Explicit On

Imports System
Imports System.Collections
Imports System.Drawing.Color
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Runtime.CompilerServices
Imports System.Windows.Forms

Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Microsoft.AnalysisServices.AdomdServer

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.Common.Definitions
Imports GarroTix.Connectors.Constants.AdomdConstants

Imports GarroTix.Common.Utility
Imports GarroTix.Common.FileLibrary
imports GarroTix.Common.Version
Imports GarroTix.Common.Errors

Imports GarroTix.Orion
imports GarroTix.Orion.Core
Imports GarroTix.MiniGraph


Partial Public Class QueryBase
	Inherits BaseObject
	Implements IQueryStatistics, IQueryTableStyle, IQueryDisplayMode, IQueryGraphStyle
	
	''' <summary>
	''' Stores the name exactly as given, with no validation or lookup against mvarCube.
	''' </summary>
	Public Overridable Property CubeName() As String
		Get
			Return mvarCubeName
		End Get
		Set(ByVal Value As String)
			mvarCubeName = Value
		End Set
	End Property
	
	''' <summary>
	''' Stores the flag exactly as given, with no other effect on the object's state.
	''' </summary>
	Public Overridable Property CheckParamWithMembers() As Boolean
		Get
			Return mvarCheckParamWithMembers
		End Get
		Set(ByVal Value As Boolean)
			mvarCheckParamWithMembers = Value
		End Set
	End Property
	
	''' <summary>
	''' Flattens the WithMembers list of every loaded parameter into one new ArrayList, in parameter
	''' order. For example, two parameters holding 2 and 1 members give a list of 3. It reads
	''' mvarQueryParameters directly rather than the QueryParameters property, so parameters still
	''' only in XML are not included.
	''' </summary>
	Public Overridable ReadOnly Property WithMembers() As System.Collections.ArrayList
		Get
			Dim objRet As New System.Collections.ArrayList
			Dim objParam As QueryParameter
			Dim lngDX As Integer
			' An empty list is returned in both early exits, never Nothing, so callers can iterate
			' the result without a null check.
			If mvarQueryParameters Is Nothing Then Return objRet
			If mvarQueryParameters.Count <= 0 Then Return objRet
			For Each objParam In mvarQueryParameters
				If Not objParam.WithMembers Is Nothing Then
					If objParam.WithMembers.Count > 0 Then
						' An exception while copying one parameter's members is swallowed. Members
						' already added from that parameter stay in the result, and the loop moves
						' on to the next parameter.
						Try
							For lngDX = 0 To objParam.WithMembers.Count - 1
								objRet.Add(objParam.WithMembers.Item(lngDX))
							Next
						Catch ex As Exception
						End Try
					End If
				End If
			Next
			Return objRet
			
		End Get
	End Property
	
	''' <summary>
	''' Falls back to the plain MDX command when no parameterised text is set. The fallback is
	''' written back into the field, so the getter changes state.
	''' </summary>
	Public Overridable Property ParemeterisedMdxCommand() As String
		Get
			
			'If this is string is empty, just set the initial mdx command as default one.
			If System.String.IsNullOrEmpty(mvarParemeterisedMdxCommand) = True Then
				mvarParemeterisedMdxCommand = mvarMdxCommand
			End If
			
			Return mvarParemeterisedMdxCommand
		End Get
		Set(ByVal Value As String)
			mvarParemeterisedMdxCommand = Value
		End Set
	End Property
	
	Public Overridable Property MdxCommand() As String
		Get
			Return mvarMdxCommand
		End Get
		Set(ByVal Value As String)
			' The parameterised text is overwritten together with the command, so any parameter
			' substitution made earlier is discarded and must be applied again after this set.
			mvarParemeterisedMdxCommand = Value
			mvarMdxCommand = Value

			' The default command is captured only while it is still empty. For other classes,
			' later sets leave it unchanged.
			If System.String.IsNullOrEmpty(mvarDefaultMdxCommand) = True Then
				mvarDefaultMdxCommand = Value
				Return
			End If
			
			' This is an exact type match, so only objects whose runtime type is QueryDesigner
			' itself, not a subclass of it, copy every new command into the default.
			If Me.GetType Is GetType(QueryDesigner) = True Then
				'' special thing for query designers
				mvarDefaultMdxCommand = Value
				Return
			End If
			
		End Set
	End Property
	
	''' <summary>
	''' The newest query history, when any exists, takes priority and overwrites the stored default.
	''' Otherwise the stored default is returned, filled first from mvarMdxCommand if it is empty.
	''' Reading QueryHistories here may load the histories from XML.
	''' </summary>
	Public ReadOnly Property DefaultMdxCommand() As String
		Get
			
			If Not QueryHistories Is Nothing Then
				
				If QueryHistories.Count > 0 Then
					' The newest history is taken as the last item. For example, with 3 histories
					' the item at index 2 is used.
					mvarDefaultMdxCommand = QueryHistories.Item(QueryHistories.Count - 1).MdxCommand
					Return mvarDefaultMdxCommand
				Else
					If System.String.IsNullOrEmpty(mvarDefaultMdxCommand) = True Then
						mvarDefaultMdxCommand = mvarMdxCommand
					End If
					Return mvarDefaultMdxCommand
				End If
				
			Else
				If System.String.IsNullOrEmpty(mvarDefaultMdxCommand) = True Then
					mvarDefaultMdxCommand = mvarMdxCommand
				End If
				
				Return mvarDefaultMdxCommand
			End If
		End Get
	End Property
	
	Public Overridable ReadOnly Property Solution() As Solution
		Get
			Return mvarSolution
		End Get
	End Property
	
	''' <summary>
	''' Both this property and Client read through mvarSolution without a guard, so they need a
	''' solution to be assigned first.
	''' </summary>
	Public Overridable ReadOnly Property Project() As Project
		Get
			Return mvarSolution.Project
		End Get
	End Property
	
	Public Overridable ReadOnly Property Client() As Client
		Get
			Return mvarSolution.Client
		End Get
	End Property
	
	Public Overridable ReadOnly Property Server() As Server.Server
		Get
			
			' Returns Nothing when no cube is attached. Database below has no such guard and needs
			' mvarCube to be set.
			If mvarCube Is Nothing Then
				Return Nothing
			Else
				Return mvarCube.Server
			End If
		End Get
	End Property
	
	Public Overridable ReadOnly Property Database() As Server.Database
		Get
			Return mvarCube.Database
		End Get
	End Property
	
	Public Overridable ReadOnly Property Cube() As Server.Cube
		Get
			Return mvarCube
		End Get
	End Property
	
	Public Overridable ReadOnly Property DefaultMeasure() As Server.Measure
		Get
			Return mvarDefaultMeasure
		End Get
	End Property
	
	''' <summary>
	''' The field is assigned before initialisation, so the initialisation routine works on the new
	''' element. Which routine runs depends on VersionSwitch.IsStableVersion.
	''' </summary>
	Public Overridable Property ItemRoot() As System.Xml.XmlElement
		Get
			Return mvarItemRoot
		End Get
		Set(ByVal Value As System.Xml.XmlElement)
			mvarItemRoot = Value
			
			If GarroTix.Common.Version.VersionSwitch.IsStableVersion = True Then
				InitialiseDocument()
			Else
				Init()
			End If
			
		End Set
	End Property
	
	Public Overridable ReadOnly Property ItemQueryProperties() As System.Xml.XmlElement
		Get
			Return mvarItemQueryProperties
		End Get
	End Property
	
	''' <summary>
	''' Reads the field directly, so it returns False until parameters have been loaded or added,
	''' even when the XML holds parameter elements.
	''' </summary>
	Public ReadOnly Property HasParameters() As Boolean
		Get
			Dim blnRet As Boolean = False
			If Not mvarQueryParameters Is Nothing Then
				If mvarQueryParameters.Count > 0 Then
					blnRet = True
				End If
			End If
			Return blnRet
		End Get
	End Property
	
	''' <summary>
	''' Creates the collection on first use. While it is empty, it fills it from the
	''' "QueryParameter" children of mvarItemQueryParameters. A collection that already has items is
	''' never reloaded, but one emptied by removal is refilled from XML on the next read.
	''' </summary>
	Public Overridable ReadOnly Property QueryParameters() As QueryParameters
		Get
			If mvarQueryParameters Is Nothing Then
				mvarQueryParameters = New QueryParameters(Me)
			End If
			
			If mvarQueryParameters.Count = 0 Then
				
				If mvarItemQueryParameters Is Nothing Then Return mvarQueryParameters
				If mvarItemQueryParameters.ChildNodes Is Nothing Then Return mvarQueryParameters
				If mvarItemQueryParameters.ChildNodes.Count <= 0 Then Return mvarQueryParameters
				Dim objItem As System.Xml.XmlElement
				Dim objParams As QueryParameter
				For Each objItem In mvarItemQueryParameters.ChildNodes
					' The element-name match is case-sensitive. Entries whose IsValidDocument is
					' False are skipped and never reach the collection.
					If objItem.Name.Equals("QueryParameter") Then
						objParams = New QueryParameter(Me, objItem)
						If objParams.IsValidDocument Then
							mvarQueryParameters.Add(objParams)
						End If
					End If
				Next
			End If
			Return mvarQueryParameters
		End Get
	End Property
	
	Public Overridable ReadOnly Property QueryHistories() As QueryHistories
		Get
			
			' Same lazy-fill rule as QueryParameters, using "QueryInternalQuery" children of
			' mvarItemQueryInternalQueries. The fill happens only while the collection holds no
			' histories.
			If mvarHistories.Count = 0 Then
				
				If mvarHistories Is Nothing Then
					mvarHistories = New QueryHistories(Me)
				End If
				
				If mvarItemQueryInternalQueries Is Nothing Then Return mvarHistories
				If mvarItemQueryInternalQueries.ChildNodes Is Nothing Then Return mvarHistories
				If mvarItemQueryInternalQueries.ChildNodes.Count <= 0 Then Return mvarHistories
				Dim objItem As System.Xml.XmlElement
				Dim objHistory As QueryHistory
				For Each objItem In mvarItemQueryInternalQueries.ChildNodes
					If objItem.Name.Equals("QueryInternalQuery") Then
						objHistory = New QueryHistory(Me, objItem)
						If objHistory.IsValidDocument Then
							mvarHistories.Add(objHistory)
						End If
					End If
				Next
			End If
			Return mvarHistories
		End Get
	End Property
	
	''' <summary>
	''' The getter creates an empty document when none is set. Most setters in this class use the
	''' mvarQueryDocument field directly, so they do not get this on-demand creation.
	''' </summary>
	Public Overridable Property QueryDocument() As GarroTix.Orion.Core.CubePlayerXmlDocument Implements IQueryTableStyle.QueryDocument
		Get
			If mvarQueryDocument Is Nothing Then
				mvarQueryDocument = New GarroTix.Orion.Core.CubePlayerXmlDocument
			End If
			Return mvarQueryDocument
		End Get
		Set(ByVal Value As GarroTix.Orion.Core.CubePlayerXmlDocument)
			mvarQueryDocument = Value
		End Set
	End Property
	
	''' <summary>
	''' Creates a QueryParameters element in mvarQueryDocument when none exists. The element is not
	''' appended to any parent here, so the caller must attach it for it to be saved.
	''' </summary>
	Friend Property MdxParametersNode() As System.Xml.XmlElement
		Get
			If mvarItemQueryParameters Is Nothing Then
				mvarItemQueryParameters = mvarQueryDocument.CreateElement("QueryParameters")
			End If
			Return mvarItemQueryParameters
		End Get
		Set(ByVal Value As System.Xml.XmlElement)
			mvarItemQueryParameters = Value
		End Set
	End Property
	
	''' <summary>
	''' This getter and the next return the stored element as is. It may be Nothing, and neither
	''' creates one on demand.
	''' </summary>
	Friend ReadOnly Property QueryLayoutsNode() As System.Xml.XmlElement
		Get
			Return mvarItemQueryLayouts
		End Get
	End Property
	
	Friend ReadOnly Property QueryHistoriesNode() As System.Xml.XmlElement
		Get
			Return mvarItemQueryInternalQueries
		End Get
	End Property
	
	Friend Property SolutionQueryElement() As System.Xml.XmlElement
		Get
			Return mvarSolutionQueryElement
		End Get
		Set(ByVal Value As System.Xml.XmlElement)
			mvarSolutionQueryElement = Value
		End Set
	End Property
	
	Public Property QueryDisplayTime() As Double Implements IQueryStatistics.QueryDisplayTime
		Get
			Return mvarQueryDisplayTime
		End Get
		Set(ByVal Value As Double)
			' All five timing setters clear mvarShortTooltip, so any text held there is discarded
			' whenever a timing value changes.
			mvarQueryDisplayTime = Value
			mvarShortTooltip = ""
		End Set
	End Property
	
	Public Property QueryExecutionTime() As Double Implements IQueryStatistics.QueryExecutionTime
		Get
			Return mvarQueryExecutionTime
		End Get
		Set(ByVal Value As Double)
			mvarQueryExecutionTime = Value
			mvarShortTooltip = ""
		End Set
	End Property
	
	Public Property QueryParseTime() As Double Implements IQueryStatistics.QueryParseTime
		Get
			Return mvarQueryParseTime
		End Get
		Set(ByVal Value As Double)
			mvarQueryParseTime = Value
			mvarShortTooltip = ""
		End Set
	End Property
	
	Public Property QueryPrepareDataTime() As Double Implements IQueryStatistics.QueryPrepareDataTime
		Get
			Return mvarQueryPrepareDataTime
		End Get
		Set(ByVal Value As Double)
			mvarQueryPrepareDataTime = Value
			mvarShortTooltip = ""
		End Set
	End Property
	
	Public Property QueryPrepareGridTime() As Double Implements IQueryStatistics.QueryPrepareGridTime
		Get
			Return mvarQueryPrepareGridTime
		End Get
		Set(ByVal Value As Double)
			mvarQueryPrepareGridTime = Value
			mvarShortTooltip = ""
		End Set
	End Property
	
	''' <summary>
	''' Only the first attribute is read, and only when it is named "value". For example,
	''' TableRowHeaderLength with value="120" gives 120, but gives 0 if another attribute comes
	''' before it. A missing element or empty text also gives 0.
	''' </summary>
	Public Property QueryTableRowHeaderLength() As Integer Implements IQueryTableStyle.QueryTableRowHeaderLength
		Get
			If mvarItemQueryTableRowHeaderLength Is Nothing Then Return 0
			If mvarItemQueryTableRowHeaderLength.Attributes.Count <= 0 Then Return 0
			If Not mvarItemQueryTableRowHeaderLength.Attributes.Item(0).Name = "value" Then Return 0
			If mvarItemQueryTableRowHeaderLength.Attributes.Item(0).Value Is Nothing Then Return 0
			If mvarItemQueryTableRowHeaderLength.Attributes.Item(0).Value.Trim = "" Then Return 0
			Try
				' Text that cannot be converted, such as "abc", makes CType throw. The exception
				' is caught and 0 is returned.
				Return CType(mvarItemQueryTableRowHeaderLength.Attributes.Item(0).Value, Integer)
			Catch ex As Exception
				Return 0
			End Try
		End Get
		Set(ByVal Value As Integer)
			' On first use, the element is created and appended under mvarItemRoot. SetAttribute
			' then replaces any existing value, and the whole document is written to mvarItemFile
			' on every set.
			If mvarItemQueryTableRowHeaderLength Is Nothing Then
				mvarItemQueryTableRowHeaderLength = mvarQueryDocument.CreateElement("TableRowHeaderLength")
				mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderLength)
			End If
			mvarItemQueryTableRowHeaderLength.SetAttribute("value", Value.ToString)
			mvarQueryDocument.Save(mvarItemFile)
		End Set
	End Property
	
	''' <summary>
	''' Follows the same single-attribute rule as the row header length, including returning 0 for
	''' missing, blank or non-numeric values.
	''' </summary>
	Public Property QueryTableColumnHeaderLength() As Integer Implements IQueryTableStyle.QueryTableColumnHeaderLength
		Get
			
			If mvarItemQueryTableColumnHeaderLength Is Nothing Then Return 0
			If mvarItemQueryTableColumnHeaderLength.Attributes.Count <= 0 Then Return 0
			If Not mvarItemQueryTableColumnHeaderLength.Attributes.Item(0).Name = "value" Then Return 0
			If mvarItemQueryTableColumnHeaderLength.Attributes.Item(0).Value Is Nothing Then Return 0
			If mvarItemQueryTableColumnHeaderLength.Attributes.Item(0).Value.Trim = "" Then Return 0
			Try
				Return CType(mvarItemQueryTableColumnHeaderLength.Attributes.Item(0).Value, Integer)
			Catch ex As Exception
				Return 0
			End Try
			
		End Get
		Set(ByVal Value As Integer)
			If mvarItemQueryTableColumnHeaderLength Is Nothing Then
				mvarItemQueryTableColumnHeaderLength = mvarQueryDocument.CreateElement("TableColumnHeaderLength")
				mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderLength)
			End If
			mvarItemQueryTableColumnHeaderLength.SetAttribute("value", Value.ToString)
			mvarQueryDocument.Save(mvarItemFile)
		End Set
	End Property
	
	''' <summary>
	''' The style text is kept as a CDATA section that must be the element's first child. Any other
	''' first child makes the getter return "". Only the returned copy is trimmed, so " x " stored
	''' gives "x" on read.
	''' </summary>
	Public Property QuerySubtotalStyle() As String Implements IQueryTableStyle.QuerySubtotalStyle
		Get
			Dim strRet As String = ""
			If mvarItemQuerySubtotalStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			' This is an exact runtime-type check, so only a node whose type is XmlCDataSection
			' itself is read.
			If mvarItemQuerySubtotalStyle.ChildNodes.Item(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
				objItem = DirectCast(mvarItemQuerySubtotalStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			
			' There are three cases. With no element, one is created and appended, CDATA holding
			' Value is added, and the document is saved. An element without children gets the
			' CDATA added and is saved. A CDATA first child has its text replaced and is saved.
			If mvarItemQuerySubtotalStyle Is Nothing Then
				mvarItemQuerySubtotalStyle = mvarQueryDocument.CreateElement("QuerySubtotalStyle")
				mvarItemRoot.AppendChild(mvarItemQuerySubtotalStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQuerySubtotalStyle.AppendChild(objDescription)
				mvarQueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQuerySubtotalStyle.ChildNodes Is Nothing Or mvarItemQuerySubtotalStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQuerySubtotalStyle.AppendChild(objDescription)
					mvarQueryDocument.Save(mvarItemFile)
				Else
					Dim obj As System.Xml.XmlNode
					obj = DirectCast(mvarItemQuerySubtotalStyle.ChildNodes.Item(0), System.Xml.XmlNode)
					' When the first child exists but is not CDATA, the set is ignored: nothing
					' changes and nothing is saved.
					If obj.GetType Is GetType(System.Xml.XmlCDataSection) Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQuerySubtotalStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						mvarQueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
		End Set
	End Property
	
	''' <summary>
	''' Works like the subtotal style, but recognises the CDATA child by comparing the runtime
	''' type's full name with "System.Xml.XmlCDataSection". Like the subtotal check, this matches
	''' only that exact type.
	''' </summary>
	Public Property QueryAverageBottomStyle() As String Implements IQueryTableStyle.QueryAverageBottomStyle
		Get
			Dim strRet As String = ""
			If mvarItemQueryAverageBottomStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			If mvarItemQueryAverageBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
				objItem = DirectCast(mvarItemQueryAverageBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			' On first creation the CDATA text comes from Value.
			If mvarItemQueryAverageBottomStyle Is Nothing Then
				mvarItemQueryAverageBottomStyle = mvarQueryDocument.CreateElement("QueryAverageBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageBottomStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageBottomStyle.AppendChild(objDescription)
				mvarQueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQueryAverageBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageBottomStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageBottomStyle.AppendChild(objDescription)
					mvarQueryDocument.Save(mvarItemFile)
				Else
					' A non-CDATA first child leaves the element and the file untouched, so the
					' new value is lost without any error.
					If mvarItemQueryAverageBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQueryAverageBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						mvarQueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
		End Set
	End Property
	
	''' <summary>
	''' Same CDATA storage and trimming rules as the other style properties, using the
	''' QueryAverageRightBottomStyle element.
	''' </summary>
	Public Property QueryAverageRightBottomStyle() As String Implements IQueryTableStyle.QueryAverageRightBottomStyle
		Get
			Dim strRet As String = ""
			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			If mvarItemQueryAverageRightBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
				objItem = DirectCast(mvarItemQueryAverageRightBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			' Uses the same three-case update as the other style setters. Each branch that changes
			' the document also saves it to mvarItemFile.
			If mvarItemQueryAverageRightBottomStyle Is Nothing Then
				mvarItemQueryAverageRightBottomStyle = mvarQueryDocument.CreateElement("QueryAverageRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightBottomStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightBottomStyle.AppendChild(objDescription)
				mvarQueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQueryAverageRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightBottomStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageRightBottomStyle.AppendChild(objDescription)
					mvarQueryDocument.Save(mvarItemFile)
				Else
					If mvarItemQueryAverageRightBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQueryAverageRightBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						mvarQueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
			
		End Set
	End Property
	
	''' <summary>
	''' Same CDATA storage and trimming rules, using the QueryAverageRightStyle element.
	''' </summary>
	Public Property QueryAverageRightStyle() As String Implements IQueryTableStyle.QueryAverageRightStyle
		Get
			Dim strRet As String = ""
			If mvarItemQueryAverageRightStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			If mvarItemQueryAverageRightStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
				objItem = DirectCast(mvarItemQueryAverageRightStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			
			' On first creation the CDATA text comes from Value.
			If mvarItemQueryAverageRightStyle Is Nothing Then
				mvarItemQueryAverageRightStyle = mvarQueryDocument.CreateElement("QueryAverageRightStyle")
				mvarItemRoot.AppendChild(mvarItemQueryAverageRightStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQueryAverageRightStyle.AppendChild(objDescription)
				mvarQueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQueryAverageRightStyle.ChildNodes Is Nothing Or mvarItemQueryAverageRightStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQueryAverageRightStyle.AppendChild(objDescription)
					mvarQueryDocument.Save(mvarItemFile)
				Else
					If mvarItemQueryAverageRightStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQueryAverageRightStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						mvarQueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
			
		End Set
	End Property
	
	''' <summary>
	''' Same CDATA storage and trimming rules, using the QueryDifferenceBottomStyle element.
	''' </summary>
	Public Property QueryDifferenceBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceBottomStyle
		Get
			Dim strRet As String = ""
			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			If mvarItemQueryDifferenceBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
				objItem = DirectCast(mvarItemQueryDifferenceBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			' The element and CDATA are created through mvarQueryDocument, so that field must
			' already hold the loaded document before this runs.
			If mvarItemQueryDifferenceBottomStyle Is Nothing Then
				mvarItemQueryDifferenceBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceBottomStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceBottomStyle.AppendChild(objDescription)
				mvarQueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQueryDifferenceBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceBottomStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQueryDifferenceBottomStyle.AppendChild(objDescription)
					mvarQueryDocument.Save(mvarItemFile)
				Else
					If mvarItemQueryDifferenceBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQueryDifferenceBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						mvarQueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
		End Set
	End Property
	
	''' <summary>
	''' Same CDATA storage and trimming rules, using the QueryDifferenceRightBottomStyle element.
	''' </summary>
	Public Property QueryDifferenceRightBottomStyle() As String Implements IQueryTableStyle.QueryDifferenceRightBottomStyle
		Get
			Dim strRet As String = ""
			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Then
				Return strRet
			End If
			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
				Return strRet
			End If
			Dim objItem As System.Xml.XmlCDataSection
			If mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
				objItem = DirectCast(mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
				strRet = objItem.Value
			End If
			Return strRet.Trim
		End Get
		Set(ByVal Value As String)
			If mvarItemQueryDifferenceRightBottomStyle Is Nothing Then
				mvarItemQueryDifferenceRightBottomStyle = mvarQueryDocument.CreateElement("QueryDifferenceRightBottomStyle")
				mvarItemRoot.AppendChild(mvarItemQueryDifferenceRightBottomStyle)
				Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
				mvarItemQueryDifferenceRightBottomStyle.AppendChild(objDescription)
				' This setter saves through the QueryDocument property instead of the field. Node
				' creation still uses the field, so the two must refer to the same document for
				' the new element to be written.
				Me.QueryDocument.Save(mvarItemFile)
			Else
				If mvarItemQueryDifferenceRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Count <= 0 Then
					Dim objDescription As System.Xml.XmlCDataSection = mvarQueryDocument.CreateCDataSection(Value)
					mvarItemQueryDifferenceRightBottomStyle.AppendChild(objDescription)
					Me.QueryDocument.Save(mvarItemFile)
				Else
					If mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Item(0).GetType().FullName = "System.Xml.XmlCDataSection" Then
						Dim objDescription As System.Xml.XmlCDataSection = DirectCast(mvarItemQueryDifferenceRightBottomStyle.ChildNodes.Item(0), System.Xml.XmlCDataSection)
						objDescription.Value = Value
						Me.QueryDocument.Save(mvarItemFile)
					End If
				End If
			End If
		End Set
	End Property
	
	
End Class
