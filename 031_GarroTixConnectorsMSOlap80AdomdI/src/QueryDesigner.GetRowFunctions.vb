' Rebuilds the row-axis function list from saved query XML. The code searches the row-axis element
' for its first QueryAxisFunctions child, turns each QueryAxisFunction under it into a
' ParserFunction, and turns each child of a QueryAxisFunctionParameters block into a
' ParserFunctionParameter on that function. Each setting comes from a CDATA section that must be
' the first child of its element, and is read as text, a boolean, a double, or an enum code or
' name. GetRowFunctions reads Cube, mvarRowParserObjects and mvarItemRowAxis, which must be set
' before the call, and fills mvarRowParserFunctions in place. Errors inside the function loop are
' caught with no handling, so the caller only sees a shorter list.
Option Strict Off
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Imports GarroTix.Common.Application
Imports GarroTix.Common.Licensing

Imports System.Xml
Imports GarroTix.Common.Translation

Partial Public Class QueryDesigner
    Inherits QueryBase

    'Identifiers of the xml structure

    ''' <summary>
    ''' Rebuilds the row-axis functions from the QueryAxisFunctions element under mvarItemRowAxis
    ''' and returns them in mvarRowParserFunctions. Every call empties and refills that same
    ''' collection, so a reference kept from an earlier call changes too.
    ''' </summary>
    Public Function GetRowFunctions() As ParserFunctions
        ' Loop variable for both the search for the container element and the walk over its
        ' function elements. Because it is typed as XmlElement, each child node is converted as it
        ' is taken from the list. A comment or text node among the children therefore throws an
        ' InvalidCastException when its turn comes.
        Dim Func As System.Xml.XmlElement
        ' Starts as Nothing so that the test after the search can tell whether any
        ' QueryAxisFunctions element was found.
        Dim ItemRowAxisFunctions As System.Xml.XmlElement = Nothing

        ' The function being built from the current QueryAxisFunction element. A fresh object
        ' replaces it for each element, and it joins the result list only once all of its children
        ' have been read.
        Dim mvarAxisFunction As ParserFunction
        ' The parameter being built from the current child of a QueryAxisFunctionParameters block.
        ' Like the function, it is replaced for each child and added only when complete.
        Dim mvarAxisFunctionParameter As ParserFunctionParameter

        ' Holds one child of a QueryAxisFunctionParameters block at a time, and each such child
        ' becomes one parameter. It is typed as XmlElement, so a child that is plain text or a
        ' comment throws on conversion and ends reading at the Try.
        Dim ItemAxisFunctionParameters As System.Xml.XmlElement
        ' Holds the setting elements inside one parameter child, such as ParameterOperator or
        ' ParameterExpression. Its name is matched in the inner Select Case.
        Dim ItemAxisParameter As System.Xml.XmlElement
        ' Holds the direct children of one QueryAxisFunction element. These are the function
        ' settings and the parameter blocks.
        Dim ItemAxisFunctionParameterNode As System.Xml.XmlElement

        ' A single variable shared by every Case below. It always refers to the CDATA section of
        ' the setting currently being read, and each Case assigns it again before use.
        Dim mxmlcData As System.Xml.XmlCDataSection

        ' The element name of the current function child. It is the key of the Select Case, and it
        ' includes any namespace prefix.
        Dim mvarNodeValue As String

        ' The collection is created once and then reused. Clearing it first means that each early
        ' return below hands back an empty list, not the functions from the last call.
        If mvarRowParserFunctions Is Nothing Then
            ' The collection is created on the first call only, and later calls reuse this same
            ' instance.
            mvarRowParserFunctions = New ParserFunctions
        Else
            ' Emptied before any of the early returns below. A call that stops early therefore
            ' never returns functions left over from an earlier call.
            mvarRowParserFunctions.Clear()
        End If

        ' Nothing is read without a cube. The caller gets an empty list, not an error.
        If Cube Is Nothing Then
            ' The cube is tested before any XML is touched, so none of the other fields are read
            ' when there is no cube.
            Return mvarRowParserFunctions
        End If

        ' Row functions are only loaded while at least one row object exists. mvarRowParserObjects
        ' is expected to be assigned before this call.
        If mvarRowParserObjects.Count <= 0 Then
            ' This test is outside the Try. If mvarRowParserObjects is Nothing, the
            ' NullReferenceException raised here reaches the caller instead of producing an empty
            ' list.
            Return mvarRowParserFunctions
        End If

        ' With no row-axis element, or one without children, there is nothing to read and the
        ' empty list is returned.
        If mvarItemRowAxis Is Nothing Then
            Return mvarRowParserFunctions
        End If

        If mvarItemRowAxis.ChildNodes Is Nothing Then
            Return mvarRowParserFunctions
        End If

        ' An axis element whose children have all been removed gives the empty list here, the same
        ' as an axis element that never had children.
        If mvarItemRowAxis.ChildNodes.Count <= 0 Then
            Return mvarRowParserFunctions
        End If

        ' Only the first QueryAxisFunctions child counts. Exit For stops the search, so any later
        ' element with that name is ignored.
        For Each Func In mvarItemRowAxis.ChildNodes
            ' String.Equals is an ordinal, case-sensitive match on Name, which includes any
            ' prefix. For example, "queryAxisFunctions" or "q:QueryAxisFunctions" is not found,
            ' and the method returns an empty list. This loop is outside the Try, so a non-element
            ' child of the axis throws straight to the caller.
            If Func.Name.Equals("QueryAxisFunctions") Then
                ' Keeps a reference into the live document rather than a copy. The loop below
                ' reads whatever the document holds at that moment.
                ItemRowAxisFunctions = Func
                Exit For
            End If
        Next

        ' A row axis without a QueryAxisFunctions element, or with an empty one, gives an empty
        ' list.
        If ItemRowAxisFunctions Is Nothing Then
            Return mvarRowParserFunctions
        End If

        If ItemRowAxisFunctions.ChildNodes Is Nothing Then
            Return mvarRowParserFunctions
        End If

        ' From this point every remaining step is inside the Try, so failures no longer reach the
        ' caller.
        If ItemRowAxisFunctions.ChildNodes.Count <= 0 Then
            Return mvarRowParserFunctions
        End If

        ' Any exception while reading ends the whole loop. Functions added before it stay in the
        ' returned list. The function being read at that moment is dropped, along with its
        ' parameters.
        Try
            ' Children with any other name are skipped. A QueryAxisFunction element with no
            ' children adds no function.
            For Each Func In ItemRowAxisFunctions.ChildNodes
                ' This is an exact match, just like the container search. The container name
                ' "QueryAxisFunctions" differs by its final "s", so a nested container element is
                ' skipped rather than read as a function.
                If Func.Name.Equals("QueryAxisFunction") Then
                    If Not Func.ChildNodes Is Nothing Then
                        ' A function element must have at least one child before a ParserFunction
                        ' is created. An empty <QueryAxisFunction/> leaves no trace in the result.
                        If Func.ChildNodes.Count > 0 Then

                            ' A new object for each function element. Properties whose elements
                            ' are missing keep the defaults of ParserFunction.
                            mvarAxisFunction = New ParserFunction

                            ' The order of the child elements does not matter. If the same element
                            ' name appears twice, the later value overwrites the earlier one.
                            For Each ItemAxisFunctionParameterNode In Func.ChildNodes
                                ' A namespace prefix is part of this name, so a prefixed setting
                                ' element matches no Case and is ignored.
                                mvarNodeValue = ItemAxisFunctionParameterNode.Name

                                ' There is no Case Else. An unknown element name leaves the
                                ' function unchanged and raises no error, so extra elements in
                                ' newer XML are passed over.
                                Select Case mvarNodeValue
                                    Case "FunctionIsLocal"
                                        ' Every setting follows the same three steps: test for
                                        ' Nothing, test for no children, then read a leading CDATA
                                        ' section. An empty element such as <FunctionIsLocal/>
                                        ' actively sets False, so it overwrites any value an
                                        ' earlier element gave. For example, a CDATA value of "1"
                                        ' followed later by <FunctionIsLocal/> ends as False.
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            mvarAxisFunction.FunctionIsLocal = False
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionIsLocal = False
                                        End If

                                        ' A value is taken only when the first child is a CDATA
                                        ' section. Plain text content leaves the property
                                        ' unchanged.
                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            ' The exact-type test on the line above makes this
                                            ' DirectCast always succeed. GetType Is compares the
                                            ' runtime type itself, so a node of any other type
                                            ' never reaches here.
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' XmlConvert.ToBoolean accepts "true", "false", "1"
                                            ' and "0". Any other text throws FormatException,
                                            ' which ends reading at the outer Try.
                                            mvarAxisFunction.FunctionIsLocal = System.Xml.XmlConvert.ToBoolean(mxmlcData.Value)
                                        End If

                                    Case "FunctionItemName"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            ' An empty element stores "" rather than leaving the
                                            ' default of ParserFunction in place.
                                            mvarAxisFunction.FunctionItemName = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionItemName = ""
                                        End If

                                        ' Only the first child is examined. If a comment or
                                        ' whitespace node comes before the CDATA section, no value
                                        ' is read. If two CDATA sections sit side by side, only
                                        ' the first counts. For example,
                                        ' <![CDATA[Sum]]><![CDATA[X]]> gives "Sum".
                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' Taken exactly as stored, with no trimming.
                                            mvarAxisFunction.FunctionItemName = mxmlcData.Value
                                        End If

                                    Case "FunctionName"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            ' Same reset-to-empty rule as FunctionItemName. An
                                            ' empty <FunctionName/> clears any name set earlier in
                                            ' the same function.
                                            mvarAxisFunction.FunctionName = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionName = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' The CDATA value is stored as is. Leading or trailing
                                            ' spaces stay part of the name.
                                            mvarAxisFunction.FunctionName = mxmlcData.Value
                                        End If

                                    Case "FunctionStandardOrder"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            ' An empty element sets False explicitly, so a later
                                            ' empty element overrides an earlier "true".
                                            mvarAxisFunction.FunctionStandardOrder = False
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionStandardOrder = False
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' Read with the same boolean rules as FunctionIsLocal,
                                            ' so "1" gives True and "yes" throws.
                                            mvarAxisFunction.FunctionStandardOrder = System.Xml.XmlConvert.ToBoolean(mxmlcData.Value)
                                        End If

                                    Case "FunctionExpression"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            ' An empty <FunctionExpression/> stores "", not
                                            ' Nothing. Callers testing this property see an empty
                                            ' string.
                                            mvarAxisFunction.FunctionExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' CDATA lets the expression contain characters such as
                                            ' < and & without escaping, and Value gives them back
                                            ' literally, line breaks included.
                                            mvarAxisFunction.FunctionExpression = mxmlcData.Value
                                        End If

                                    ' The element name is FunctionWithExpression, but the property
                                    ' it fills is WithExpression. XML writers must use the element
                                    ' name shown in this Case.
                                    Case "FunctionWithExpression"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            mvarAxisFunction.WithExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.WithExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' Stored as raw text from the CDATA section, with the
                                            ' same first-child rule as the other text settings.
                                            mvarAxisFunction.WithExpression = mxmlcData.Value
                                        End If

                                    Case "FunctionHelperExpression"
                                        If ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            ' Same reset rule: an empty element clears any helper
                                            ' expression read earlier for this function.
                                            mvarAxisFunction.FunctionHelperExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count <= 0 Then
                                            mvarAxisFunction.FunctionHelperExpression = ""
                                        End If

                                        If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 AndAlso ItemAxisFunctionParameterNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                            mxmlcData = DirectCast(ItemAxisFunctionParameterNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                            ' A CDATA section holding only whitespace is stored as
                                            ' that whitespace. It does not become "".
                                            mvarAxisFunction.FunctionHelperExpression = mxmlcData.Value
                                        End If

                                    ' Each QueryAxisFunctionParameters block appends to
                                    ' FunctionParameters. Two blocks in one function give the
                                    ' parameters of both, in document order.
                                    Case "QueryAxisFunctionParameters"
                                        ' A block with no children adds no parameters and raises
                                        ' no error. Later blocks in the same function are still
                                        ' read.
                                        If Not ItemAxisFunctionParameterNode.ChildNodes Is Nothing Then
                                            If ItemAxisFunctionParameterNode.ChildNodes.Count > 0 Then
                                                ' Every child here becomes one parameter, whatever
                                                ' its element name. Children without content are
                                                ' skipped and add nothing.
                                                For Each ItemAxisFunctionParameters In ItemAxisFunctionParameterNode.ChildNodes
                                                    ' A parameter child with no child nodes at all, such
                                                    ' as <Param/>, is skipped. A child whose content is
                                                    ' plain text instead reaches the inner loop and
                                                    ' throws on conversion to XmlElement.
                                                    If Not ItemAxisFunctionParameters.ChildNodes Is Nothing Then
                                                        If ItemAxisFunctionParameters.ChildNodes.Count > 0 Then
                                                            ' A new parameter for each child. Settings that are
                                                            ' missing keep the defaults of
                                                            ' ParserFunctionParameter.
                                                            mvarAxisFunctionParameter = New ParserFunctionParameter

                                                            ' As with functions, the order of the parameter
                                                            ' elements does not matter, and a repeated name
                                                            ' keeps the last value.
                                                            For Each ItemAxisParameter In ItemAxisFunctionParameters.ChildNodes
                                                                ' Matched by exact element name. Names not listed
                                                                ' here are ignored, and the parameter keeps its
                                                                ' default for any setting that is not present.
                                                                Select Case ItemAxisParameter.Name
                                                                    Case "ParameterExpressionConnector"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' An empty connector element resets the connector to
                                                                            ' NoExpression, which overrides any value read
                                                                            ' earlier for this parameter.
                                                                            mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.NoExpression
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.NoExpression
                                                                        End If

                                                                        ' The connector is also read from the first child
                                                                        ' only, and only when that child is CDATA.
                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)

                                                                            ' The connector may be stored either as its numeric
                                                                            ' code or as the enum member name. For example, "2"
                                                                            ' and "ConnectorOR" both give ConnectorOR. Any other
                                                                            ' text falls back to NoExpression and does not raise
                                                                            ' an error.
                                                                            Select Case mxmlcData.Value
                                                                                ' The Cases are tried from top to bottom and the
                                                                                ' first match wins. The codes run from "0" to "4":
                                                                                ' "0" gives NoExpression, "3" gives ConnectorCLOSE
                                                                                ' and "4" gives ConnectorOPEN.
                                                                                Case "0"
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.NoExpression
                                                                                Case "1"
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorAND
                                                                                Case "2"
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorOR
                                                                                Case "3"
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorCLOSE
                                                                                Case "4"
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorOPEN
                                                                                ' Each name Case compares against the enum member's
                                                                                ' ToString, so the stored text must equal the member
                                                                                ' name exactly. " 2" with a leading space matches
                                                                                ' neither a code nor a name.
                                                                                Case ParserParameterExpressionConnector.NoExpression.ToString
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.NoExpression
                                                                                Case ParserParameterExpressionConnector.ConnectorAND.ToString
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorAND
                                                                                Case ParserParameterExpressionConnector.ConnectorOR.ToString
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorOR
                                                                                Case ParserParameterExpressionConnector.ConnectorCLOSE.ToString
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorCLOSE
                                                                                Case ParserParameterExpressionConnector.ConnectorOPEN.ToString
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.ConnectorOPEN
                                                                                Case Else
                                                                                    ' Unknown text becomes NoExpression instead of
                                                                                    ' throwing. A mistyped connector is therefore
                                                                                    ' silently lost, while a bad boolean stops the whole
                                                                                    ' read.
                                                                                    mvarAxisFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.NoExpression
                                                                            End Select
                                                                        End If

                                                                    Case "ParameterExpression"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' An empty element stores "", which overrides any
                                                                            ' ParameterExpression read earlier for this
                                                                            ' parameter.
                                                                            mvarAxisFunctionParameter.ParameterExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                            ' Stored as the raw expression text from the CDATA
                                                                            ' section.
                                                                            mvarAxisFunctionParameter.ParameterExpression = mxmlcData.Value
                                                                        End If

                                                                    Case "ParameterMembersExpression"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' Same empty-element reset as ParameterExpression.
                                                                            mvarAxisFunctionParameter.ParameterMembersExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterMembersExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                            ' The members expression is stored as raw CDATA
                                                                            ' text, with no parsing or checking here.
                                                                            mvarAxisFunctionParameter.ParameterMembersExpression = mxmlcData.Value
                                                                        End If

                                                                    Case "ParameterIsNumeric"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' An empty element sets False explicitly, so it
                                                                            ' overrides an earlier "true" for this parameter.
                                                                            mvarAxisFunctionParameter.ParameterIsNumeric = False
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterIsNumeric = False
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                            ' Same boolean rules as above. A value other than
                                                                            ' true/false/1/0 throws and ends reading.
                                                                            mvarAxisFunctionParameter.ParameterIsNumeric = System.Xml.XmlConvert.ToBoolean(mxmlcData.Value)
                                                                        End If

                                                                    Case "ParameterOperator"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' An empty operator element resets the operator to
                                                                            ' NoOperator.
                                                                            mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.NoOperator
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.NoOperator
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)

                                                                            ' The operator may be stored either as a numeric
                                                                            ' code from "0" to "9" or as a member name. For
                                                                            ' example, "4" gives BiggerEqual. Text that matches
                                                                            ' none of the cases gives NoOperator.
                                                                            Select Case mxmlcData.Value
                                                                                ' Numeric codes map as follows: "1" gives
                                                                                ' OperatorLess, "2" OperatorLessOrEqual, "3"
                                                                                ' OperatorEqual, "4" OperatorMoreOrEqual, "5"
                                                                                ' OperatorMore, "6" OperatorDifferent, "7"
                                                                                ' OperatorNot, "8" OperatorNotIsEmpty and "9"
                                                                                ' OperatorNotNull. A code with more digits, such as
                                                                                ' "10", matches no Case.
                                                                                Case "0"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.NoOperator
                                                                                Case "1"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorLess
                                                                                Case "2"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorLessOrEqual
                                                                                Case "3"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorEqual
                                                                                Case "4"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorMoreOrEqual
                                                                                Case "5"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorMore
                                                                                Case "6"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorDifferent
                                                                                Case "7"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNot
                                                                                Case "8"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty
                                                                                Case "9"
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNotNull
                                                                                ' The name Cases compare against the ToString of
                                                                                ' NoOperator, Equal, Bigger, Lower, BiggerEqual,
                                                                                ' LowerEqual, ParameterValue and LIKE. These are a
                                                                                ' different set of members from those reached
                                                                                ' through the numeric codes.
                                                                                Case ParserParameterOperator.NoOperator.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.NoOperator
                                                                                Case ParserParameterOperator.Equal.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.Equal
                                                                                Case ParserParameterOperator.Bigger.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.Bigger
                                                                                Case ParserParameterOperator.Lower.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.Lower
                                                                                Case ParserParameterOperator.BiggerEqual.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.BiggerEqual
                                                                                Case ParserParameterOperator.LowerEqual.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.LowerEqual
                                                                                Case ParserParameterOperator.ParameterValue.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.ParameterValue
                                                                                Case ParserParameterOperator.LIKE.ToString
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.LIKE
                                                                                Case Else
                                                                                    ' Unmatched text becomes NoOperator without raising
                                                                                    ' an error. A misspelt operator therefore reads as
                                                                                    ' no operator at all.
                                                                                    mvarAxisFunctionParameter.ParameterOperator = ParserParameterOperator.NoOperator
                                                                            End Select
                                                                        End If
                                                                    ' Assigning Nothing sets the property to the default
                                                                    ' value of its type.
                                                                    Case "ParameterValueNumeric"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            mvarAxisFunctionParameter.ParameterValueNumeric = Nothing
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            ' An empty element resets the numeric value in the
                                                                            ' same way as a missing child list does.
                                                                            mvarAxisFunctionParameter.ParameterValueNumeric = Nothing
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                            mvarAxisFunctionParameter.ParameterValueNumeric = System.Xml.XmlConvert.ToDouble(mxmlcData.Value)
                                                                        End If

                                                                    Case "ParameterValueExpression"
                                                                        If ItemAxisParameter.ChildNodes Is Nothing Then
                                                                            ' An empty element stores "" for the value
                                                                            ' expression.
                                                                            mvarAxisFunctionParameter.ParameterValueExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count <= 0 Then
                                                                            mvarAxisFunctionParameter.ParameterValueExpression = ""
                                                                        End If

                                                                        If ItemAxisParameter.ChildNodes.Count > 0 AndAlso ItemAxisParameter.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                            mxmlcData = DirectCast(ItemAxisParameter.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                            ' Kept as text. It sits next to
                                                                            ' ParameterValueNumeric, and the shown code does not
                                                                            ' choose between the two.
                                                                            mvarAxisFunctionParameter.ParameterValueExpression = mxmlcData.Value
                                                                        End If
                                                                End Select
                                                            Next

                                                            ' The parameter was created just before the inner
                                                            ' loop, so it is never Nothing here. Each parameter
                                                            ' child that has content adds exactly one parameter.
                                                            If Not mvarAxisFunctionParameter Is Nothing Then
                                                                ' A parameter is added only after all its child
                                                                ' elements have been read, so it joins the list with
                                                                ' its complete settings.
                                                                mvarAxisFunction.FunctionParameters.Add(mvarAxisFunctionParameter)
                                                            End If
                                                        End If
                                                    End If
                                                Next
                                            End If
                                        End If
                                End Select
                            Next

                            ' Functions enter the result in the same order as their
                            ' QueryAxisFunction elements in the XML. Skipped or empty elements
                            ' leave no gap.
                            If Not mvarAxisFunction Is Nothing Then
                                ' A function is added only after all its children, including its
                                ' parameter blocks, have been read. A function interrupted by an
                                ' exception is therefore never added half filled.
                                mvarRowParserFunctions.Add(mvarAxisFunction)
                            End If

                        End If
                    End If
                End If
            Next
        Catch ex As System.Exception
        End Try

        ' Returns the member collection itself, not a copy. Changes the caller makes to it are
        ' seen by the next caller until the next call clears it again.
        Return mvarRowParserFunctions
    End Function
End Class
