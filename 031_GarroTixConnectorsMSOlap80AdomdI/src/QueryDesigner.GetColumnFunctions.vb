' Reads the functions stored under the column axis of the query XML and returns them, with their
' parameters, as ParserFunction objects, and returns the XML text of the query root.
' GetColumnFunctions walks from the column axis element to its QueryAxisFunctions child, then to
' each QueryAxisFunction, its property elements and its QueryAxisFunctionParameters. It takes each
' value from a CDATA section and converts booleans, numbers and enum codes. The cube, the parsed
' column objects, the column axis element and the root element all come from fields this file only
' reads, so other code must set them first or the results are empty. The function list lives in a
' field that each call clears and refills, so all callers share one collection.
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements Server.ILocalization

#Region "Declarations"

#End Region

#Region "Private methods and functions"

    ''' <summary>
    ''' Rebuilds the column-axis function list from the stored XML on every call. It returns an
    ''' empty collection, never Nothing, when there is no cube, no parsed column objects, no
    ''' column axis element or no QueryAxisFunctions element. Parsing stops at the first
    ''' exception, and the functions added before it are still returned.
    ''' </summary>
    Public Function GetColumnFunctions() As ParserFunctions

        ' Clearing instead of replacing keeps the instance stable: a caller still holding the
        ' list from an earlier call sees it emptied and refilled here.
        If mvarColumnParserFunctions Is Nothing = True Then
            ' The first call creates the collection. The field then keeps it, so every later call
            ' takes the Clear branch and works on the same object.
            mvarColumnParserFunctions = New ParserFunctions
        Else
            ' Clear runs before any of the guards below. Every early return therefore hands back
            ' an emptied list rather than what an earlier call found, so a cube or axis that has
            ' since gone away also resets what callers see.
            mvarColumnParserFunctions.Clear()
        End If

        ' The cube is only checked for presence, and nothing is read from it in this method.
        ' Without one the list stays empty, whatever the XML holds.
        If Cube Is Nothing = True Then
            Return mvarColumnParserFunctions
        End If

        ' Functions are read only when column objects already exist. An axis with functions
        ' but no parsed objects yields an empty list even though the XML holds functions.
        If mvarColumnParserObjects.Count <= 0 Then
            ' Nothing in this method fills mvarColumnParserObjects, so the code that fills it must
            ' run before this call for any function to be returned.
            Return mvarColumnParserFunctions
        End If

        ' mvarItemColumnAxis is the element whose direct children are searched for
        ' QueryAxisFunctions. When it has not been set, there is nothing to walk.
        If mvarItemColumnAxis Is Nothing = True Then
            Return mvarColumnParserFunctions
        End If

        If mvarItemColumnAxis.ChildNodes Is Nothing = True Then
            Return mvarColumnParserFunctions
        End If

        ' An axis element written as an empty tag has no children, so it returns here with the
        ' list still empty.
        If mvarItemColumnAxis.ChildNodes.Count <= 0 Then
            Return mvarColumnParserFunctions
        End If

        ' Starting at Nothing lets the check after the loop tell whether a QueryAxisFunctions
        ' child was found at all.
        Dim objItemColumnFunctions As XmlElement = Nothing
        Dim objItemColumn As XmlElement

        ' The loop variable is typed XmlElement, so every child of the axis must be an
        ' element. A comment or other non-element child raises InvalidCastException here,
        ' outside the Try block below.
        For Each objItemColumn In mvarItemColumnAxis.ChildNodes

            ' Only the first QueryAxisFunctions element is used; any later one is ignored.
            If objItemColumn.Name.Equals("QueryAxisFunctions") = True Then
                ' Only direct children of the axis are compared, so a QueryAxisFunctions element
                ' nested one level deeper is not found. String.Equals compares ordinally and with
                ' case, so "queryaxisfunctions" does not match.
                objItemColumnFunctions = objItemColumn
                Exit For
            End If

        Next

        ' With no QueryAxisFunctions child the axis holds no functions, and the emptied list is
        ' returned.
        If objItemColumnFunctions Is Nothing = True Then
            Return mvarColumnParserFunctions
        End If

        If objItemColumnFunctions.ChildNodes Is Nothing = True Then
            Return mvarColumnParserFunctions
        End If

        ' An empty QueryAxisFunctions element also gives an empty list, the same result as a
        ' missing one.
        If objItemColumnFunctions.ChildNodes.Count <= 0 Then
            Return mvarColumnParserFunctions
        End If

        ' Everything from here on sits in one Try. Any failure, such as a non-element child, a
        ' bad boolean or a bad number, ends the whole loop, and the Catch discards the
        ' exception.
        Try

            ' Declared once and reassigned by each pass of the loop below. The typed declaration
            ' is what makes the For Each cast every child to XmlElement.
            Dim objItemColumnFunction As XmlElement
            ' Holds the function being built. It is replaced by a new object for each
            ' QueryAxisFunction that has children, and it is added to the list only once its whole
            ' element has been read.
            Dim mvarParserFunction As ParserFunction

            ' Children are visited in document order. For example, with three QueryAxisFunction
            ' elements and an XML comment between the second and the third, the cast fails on the
            ' comment, the Catch ends parsing, and the list holds two entries.
            For Each objItemColumnFunction In objItemColumnFunctions.ChildNodes

                ' Children with any other name are skipped. A QueryAxisFunction with no
                ' children produces no entry at all.
                If objItemColumnFunction.Name.Equals("QueryAxisFunction") = True Then

                    If objItemColumnFunction.ChildNodes Is Nothing = False Then

                        If objItemColumnFunction.ChildNodes.Count > 0 Then

                            ' A new object per function element keeps values from one function
                            ' from carrying into the next.
                            mvarParserFunction = New ParserFunction

                            ' The same XmlElement cast applies to the children of a
                            ' QueryAxisFunction. A non-element child there ends all parsing, and
                            ' the function being built is dropped because it has not been added
                            ' yet.
                            Dim objItemColumnFunctionProperty As XmlElement
                            ' CData is shared by every property case below. It is always assigned
                            ' just before it is read, so a value from one property never reaches
                            ' another.
                            Dim CData As XmlCDataSection

                            ' Properties are read in the order they appear. Their order in the XML
                            ' only matters when a name repeats.
                            For Each objItemColumnFunctionProperty In objItemColumnFunction.ChildNodes

                                ' Unknown property names are ignored. If a property appears
                                ' twice, the later value overwrites the earlier one.
                                Select Case objItemColumnFunctionProperty.Name

                                    ' FunctionIsLocal is read as a boolean from the CDATA text.
                                    Case "FunctionIsLocal"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionIsLocal = False
                                        End If

                                        ' An empty element such as an empty FunctionIsLocal tag
                                        ' sets False, and Exit Select skips the CDATA check below
                                        ' and moves on to the next property.
                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionIsLocal = False
                                            Exit Select
                                        End If

                                        ' Values are expected as CDATA, and only the first
                                        ' child node is looked at. A plain text child leaves
                                        ' the property at its default. If a value is split
                                        ' across several CDATA sections, only the first part
                                        ' is read.
                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            ' The DirectCast matches the type name that was just
                                            ' checked, so it is reached only for a CDATA node.
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            ' XmlConvert.ToBoolean accepts only "true", "false",
                                            ' "1" or "0", with surrounding whitespace allowed.
                                            ' "True" or "yes" throws FormatException, which ends
                                            ' parsing through the outer Catch.
                                            mvarParserFunction.FunctionIsLocal = XmlConvert.ToBoolean(CData.Value)
                                        End If

                                    ' FunctionItemName is copied from the CDATA text as it stands,
                                    ' without trimming, so a value written with spaces around a
                                    ' name keeps those spaces.
                                    Case "FunctionItemName"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionItemName = ""
                                        End If

                                        ' An empty element and a missing element differ here. An
                                        ' empty FunctionItemName sets an empty string, while a
                                        ' missing one leaves whatever ParserFunction starts with.
                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionItemName = ""
                                            Exit Select
                                        End If

                                        ' The test compares the exact runtime type name of the
                                        ' first child. If whitespace is kept when the XML is
                                        ' loaded, a whitespace node before the CDATA becomes the
                                        ' first child, fails the test, and the property keeps its
                                        ' earlier value.
                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            mvarParserFunction.FunctionItemName = CData.Value
                                        End If

                                    ' FunctionName is copied from the CDATA text as it stands. An
                                    ' empty element sets an empty string, and a missing one leaves
                                    ' the default.
                                    Case "FunctionName"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionName = ""
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionName = ""
                                            Exit Select
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            mvarParserFunction.FunctionName = CData.Value
                                        End If

                                    ' FunctionStandardOrder is read as a boolean by the same steps
                                    ' as FunctionIsLocal.
                                    Case "FunctionStandardOrder"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionStandardOrder = False
                                        End If

                                        ' An empty element sets False, as with FunctionIsLocal.
                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionStandardOrder = False
                                            Exit Select
                                        End If

                                        ' Same rules as FunctionIsLocal: for example "1" gives
                                        ' True and "0" gives False.
                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            mvarParserFunction.FunctionStandardOrder = XmlConvert.ToBoolean(CData.Value)
                                        End If

                                    ' FunctionExpression is stored exactly as written. Because it
                                    ' comes from CDATA, it can hold characters such as < and &
                                    ' without XML escaping.
                                    Case "FunctionExpression"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionExpression = ""
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionExpression = ""
                                            Exit Select
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            mvarParserFunction.FunctionExpression = CData.Value
                                        End If
                                    Case "FunctionWithExpression"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.WithExpression = ""
                                        End If

                                        ' An empty FunctionWithExpression element clears
                                        ' WithExpression to an empty string.
                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.WithExpression = ""
                                            Exit Select
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            ' The FunctionWithExpression element fills the
                                            ' WithExpression property, not FunctionExpression.
                                            mvarParserFunction.WithExpression = CData.Value
                                        End If

                                    ' Read by the same rules as the other text properties: the
                                    ' first child must be CDATA, and its text is copied unchanged.
                                    Case "FunctionHelperExpression"

                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = True Then
                                            mvarParserFunction.FunctionHelperExpression = ""
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes.Count <= 0 Then
                                            mvarParserFunction.FunctionHelperExpression = ""
                                            Exit Select
                                        End If

                                        If objItemColumnFunctionProperty.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                            CData = DirectCast(objItemColumnFunctionProperty.ChildNodes(0), XmlCDataSection)
                                            ' The FunctionHelperExpression element fills
                                            ' FunctionHelperExpression.
                                            mvarParserFunction.FunctionHelperExpression = CData.Value
                                        End If

                                    ' The parameters element sits in the same property loop, so it
                                    ' may come before or after the other properties. If it appears
                                    ' twice, the parameters of both are appended, because this
                                    ' case only adds to FunctionParameters and never replaces it.
                                    Case "QueryAxisFunctionParameters"

                                        ' A function without a parameters element, or with an
                                        ' empty one, is still added, with no parameters.
                                        If objItemColumnFunctionProperty.ChildNodes Is Nothing = False Then

                                            If objItemColumnFunctionProperty.ChildNodes.Count > 0 Then

                                                ' The XmlElement type makes every child of the
                                                ' parameters element subject to the same cast. A
                                                ' comment or other non-element node here ends all
                                                ' parsing through the Catch.
                                                Dim objItemColumnFunctionParameters As XmlElement

                                                ' The name of each child is not checked, so every
                                                ' element under QueryAxisFunctionParameters is read
                                                ' as one parameter. Elements with no children are
                                                ' skipped and add no parameter.
                                                For Each objItemColumnFunctionParameters In objItemColumnFunctionProperty.ChildNodes

                                                    If objItemColumnFunctionParameters.ChildNodes Is Nothing = False Then

                                                        If objItemColumnFunctionParameters.ChildNodes.Count > 0 Then

                                                            ' A new parameter object per element keeps values
                                                            ' from one parameter from leaking into the next.
                                                            ' Properties that are absent keep the defaults of
                                                            ' ParserFunctionParameter.
                                                            Dim mvarParserFunctionParameter As ParserFunctionParameter = New ParserFunctionParameter
                                                            ' Children of a parameter element are cast to
                                                            ' XmlElement as well. A failure partway through a
                                                            ' parameter loses that parameter and its function.
                                                            Dim objItemColumnFunctionParameter As XmlElement

                                                            ' Names with no Case below fall through the Select,
                                                            ' because it has no Case Else, and are ignored.
                                                            For Each objItemColumnFunctionParameter In objItemColumnFunctionParameters.ChildNodes

                                                                Select Case objItemColumnFunctionParameter.Name

                                                                    ' The connector is read from CDATA text, either as a
                                                                    ' digit code or as a member name.
                                                                    Case "ParameterExpressionConnector"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.None
                                                                        End If

                                                                        ' An empty connector element gives None and skips
                                                                        ' the text match below.
                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.None
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)

                                                                            ' The connector may be stored either as a digit code
                                                                            ' or as the enum member name. For example, both "3"
                                                                            ' and "Or" give Or. Any other text gives None, so an
                                                                            ' unexpected value never raises an error here.
                                                                            Select Case CData.Value
                                                                                ' Matching is on the exact text, so " 3" with a
                                                                                ' space or "03" matches no case and falls to Case
                                                                                ' Else, giving None.
                                                                                Case "0" : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.None
                                                                                Case "1" : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.And
                                                                                Case "2" : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Not
                                                                                Case "3" : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Or
                                                                                Case "4" : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Xor
                                                                                ' The name comparisons use the text of ToString on
                                                                                ' each enum member, so renaming a member changes
                                                                                ' which stored text is recognised.
                                                                                Case ParserParameterExpressionConnector.None.ToString : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.None
                                                                                ' These text comparisons follow the project's Option
                                                                                ' Compare setting, so whether "or" in lower case
                                                                                ' matches Or depends on that setting.
                                                                                Case ParserParameterExpressionConnector.And.ToString : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.And
                                                                                Case ParserParameterExpressionConnector.Not.ToString : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Not
                                                                                Case ParserParameterExpressionConnector.Or.ToString : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Or
                                                                                Case ParserParameterExpressionConnector.Xor.ToString : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.Xor
                                                                                ' Case Else sets None rather than leaving the field
                                                                                ' alone. An unrecognised value therefore overwrites
                                                                                ' a connector set by an earlier
                                                                                ' ParameterExpressionConnector element in the same
                                                                                ' parameter.
                                                                                Case Else : mvarParserFunctionParameter.ParameterExpressionConnector = ParserParameterExpressionConnector.None
                                                                            End Select

                                                                        End If

                                                                    ' ParameterExpression is copied from the CDATA text
                                                                    ' unchanged. An empty element sets an empty string.
                                                                    Case "ParameterExpression"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterExpression = ""
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterExpression = ""
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)
                                                                            mvarParserFunctionParameter.ParameterExpression = CData.Value
                                                                        End If

                                                                    ' ParameterMembersExpression follows the same text
                                                                    ' rules: CDATA is copied unchanged, and an empty
                                                                    ' element gives an empty string.
                                                                    Case "ParameterMembersExpression"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterMembersExpression = ""
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterMembersExpression = ""
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)
                                                                            mvarParserFunctionParameter.ParameterMembersExpression = CData.Value
                                                                        End If

                                                                    ' A bad value such as "yes" throws FormatException
                                                                    ' from XmlConvert.ToBoolean. That ends all parsing,
                                                                    ' loses the current parameter and function, and
                                                                    ' keeps only the functions already added.
                                                                    Case "ParameterIsNumeric"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterIsNumeric = False
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterIsNumeric = False
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)
                                                                            ' Same boolean rules as the function flags: only
                                                                            ' "true", "false", "1" or "0" parse.
                                                                            mvarParserFunctionParameter.ParameterIsNumeric = XmlConvert.ToBoolean(CData.Value)
                                                                        End If

                                                                    Case "ParameterOperator"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.None
                                                                        End If

                                                                        ' An empty operator element gives None and skips the
                                                                        ' code match below.
                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.None
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then

                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)

                                                                            ' Digit codes "0" to "9" cover every operator listed
                                                                            ' here. Name text is matched only for the members
                                                                            ' that have a name case below; any other text,
                                                                            ' including the names of the remaining members,
                                                                            ' gives None.
                                                                            Select Case CData.Value
                                                                                ' The digit codes and the name cases lead to
                                                                                ' different members. For example, "3" gives
                                                                                ' OperatorEqual while "Equals" gives Equals, so the
                                                                                ' two spellings of a comparison are not
                                                                                ' interchangeable.
                                                                                Case "0" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.None
                                                                                Case "1" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorLess
                                                                                Case "2" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorLessOrEqual
                                                                                Case "3" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorEqual
                                                                                Case "4" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorMoreOrEqual
                                                                                Case "5" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorMore
                                                                                Case "6" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorDifferent
                                                                                Case "7" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNot
                                                                                Case "8" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNotIsEmpty
                                                                                Case "9" : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.OperatorNotNull
                                                                                ' As with the connector, these matches depend on the
                                                                                ' exact ToString text of each enum member.
                                                                                Case ParserParameterOperator.None.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.None
                                                                                Case ParserParameterOperator.Contains.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.Contains
                                                                                Case ParserParameterOperator.ConsistsOf.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.ConsistsOf
                                                                                Case ParserParameterOperator.Equals.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.Equals
                                                                                Case ParserParameterOperator.GreaterThan.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.GreaterThan
                                                                                Case ParserParameterOperator.GreaterThanOrEqual.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.GreaterThanOrEqual
                                                                                Case ParserParameterOperator.LowerThan.ToString : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.LowerThan
                                                                                ' As with the connector, an unrecognised value
                                                                                ' replaces any operator set earlier in the same
                                                                                ' parameter with None.
                                                                                Case Else : mvarParserFunctionParameter.ParameterOperator = ParserParameterOperator.None
                                                                            End Select

                                                                        End If

                                                                    Case "ParameterValueNumeric"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterValueNumeric = 0
                                                                        End If

                                                                        ' An empty numeric element gives 0, which cannot be
                                                                        ' told apart from a stored "0".
                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterValueNumeric = 0
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)
                                                                            mvarParserFunctionParameter.ParameterValueNumeric = XmlConvert.ToDouble(CData.Value)
                                                                        End If

                                                                    ' ParameterValueExpression is copied from the CDATA
                                                                    ' text unchanged, and an empty element sets an empty
                                                                    ' string.
                                                                    Case "ParameterValueExpression"

                                                                        If objItemColumnFunctionParameter.ChildNodes Is Nothing = True Then
                                                                            mvarParserFunctionParameter.ParameterValueExpression = ""
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes.Count <= 0 Then
                                                                            mvarParserFunctionParameter.ParameterValueExpression = ""
                                                                            Exit Select
                                                                        End If

                                                                        If objItemColumnFunctionParameter.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                                                                            CData = DirectCast(objItemColumnFunctionParameter.ChildNodes(0), XmlCDataSection)
                                                                            mvarParserFunctionParameter.ParameterValueExpression = CData.Value
                                                                        End If

                                                                End Select

                                                            Next

                                                            ' The parameter is added only after all its property
                                                            ' elements are read. An exception partway through a
                                                            ' parameter therefore adds none of it.
                                                            If mvarParserFunctionParameter Is Nothing = False Then
                                                                ' Parameters are added in document order, so their
                                                                ' position in the XML is their position in
                                                                ' FunctionParameters.
                                                                mvarParserFunction.FunctionParameters.Add(mvarParserFunctionParameter)
                                                            End If

                                                        End If

                                                    End If

                                                Next

                                            End If

                                        End If

                                End Select

                            Next

                            ' The function is added only after all its properties and parameters
                            ' are read. An exception inside it leaves it out entirely, while
                            ' functions added before stay in the list.
                            If mvarParserFunction Is Nothing = False Then
                                ' Functions are added in document order of the
                                ' QueryAxisFunction elements.
                                mvarColumnParserFunctions.Add(mvarParserFunction)
                            End If

                        End If

                    End If

                End If

            Next

        Catch ex As Exception
        End Try

        ' This is the same collection instance returned on every call, filled only as far as
        ' parsing got.
        Return mvarColumnParserFunctions

    End Function

#End Region

#Region "Public methods and functions"

    ''' <summary>
    ''' Get the entire Xml code of the query 
    ''' </summary>
    Public Function GetOuterXML() As String
        ' With no root element the result is an empty string, never Nothing.
        Dim mvarOuterXML As String = ""
        ' mvarItemRoot is set by other code in the class and is only checked for presence here.
        If mvarItemRoot Is Nothing = True Then Return mvarOuterXML
        ' OuterXml includes the root element itself. For a root of <Query><A/></Query>, the
        ' whole text is returned.
        mvarOuterXML = mvarItemRoot.OuterXml
        ' OuterXml is built from the current document tree on each call, so changes made to the
        ' tree since the last call are included.
        Return mvarOuterXML
    End Function

    ''' <summary>
    ''' Get only the body inside the root element of the query 
    ''' </summary>
    Public Function GetInnerXML() As String
        ' With no root element the result is an empty string, never Nothing.
        Dim mvarInnerXML As String = ""
        If mvarItemRoot Is Nothing = True Then Return mvarInnerXML
        ' InnerXml leaves out the root tags. For a root of <Query><A/></Query>, the result is
        ' "<A/>".
        mvarInnerXML = mvarItemRoot.InnerXml
        ' A root with no children also gives an empty string, so from the result alone a caller
        ' cannot tell an empty root from a missing one.
        Return mvarInnerXML
    End Function

#End Region

End Class
