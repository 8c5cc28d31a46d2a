' Rebuilds a level's inner-function settings from saved XML as part of the QueryDesigner's XML
' loading. GetCPLevel scans the direct children of a parent element for InnerFunction elements. It
' reads each one's CDATA-valued fields and nested parameter list into a CPInnerFunction, then
' wraps that in a CPLevel derived from the given Level. When several InnerFunction elements
' appear, each new CPLevel is built from the previous one rather than from the Level, and only the
' last is returned. Exceptions while reading an InnerFunction are absorbed by a catch block, so
' loading continues with the remaining siblings.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.FunctionLibrary
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.FileLibrary
Imports GarroTix.Connectors.MSOlap80.AdomdConstants
Imports GarroTix.Connectors.MSOlap80.AdomdServer2000

#End Region

#Region " PropertiesMappings namespace "

Partial Public Class QueryDesigner
	Inherits QueryBase
	Implements Server.ILocalization

#Region " Private Functions "

#Region " Load XML "

#Region " Sub Elements "

#Region " Get CPLevel "

       ''' <summary>
       ''' Returns Nothing when the parent is Nothing, has no children, or none of its InnerFunction
       ''' children gets through parsing. Otherwise it returns the CPLevel made for the last
       ''' InnerFunction that parsed. Neither ByRef argument is reassigned here, so callers see the
       ''' same references afterwards. Example: children InnerFunction A, Other, InnerFunction B
       ''' give CPLevel(MyLevel) holding A, then a CPLevel built on that level holding B, and the
       ''' second is returned.
       ''' </summary>
       Private Function GetCPLevel(ByRef MyLevel As Level, ByRef MyParentElement As System.Xml.XmlElement) As CPLevel

           ' Holds the result and stays Nothing until an InnerFunction element is fully read,
           ' which lets Nothing mean that no function was found.
           Dim _CPLevel As CPLevel = Nothing
           ' Remembers the CPLevel made for the previous InnerFunction, so the next one is built
           ' on it instead of on MyLevel.
           Dim _CPLevelToUpdate As CPLevel = Nothing
           ' Loop variable for the parent's direct children; it is declared here because the Next
           ' statement names it.
           Dim _CPLevel_Child_Element As System.Xml.XmlElement

           'Get CPLevel

           If MyParentElement IsNot Nothing Then
               ' Together with the count check below, this leaves the result Nothing for a parent
               ' with no children, without entering the loop.
               If MyParentElement.ChildNodes IsNot Nothing Then
                   If MyParentElement.ChildNodes.Count > 0 Then

                       ' Only direct children are examined; InnerFunction elements nested deeper
                       ' in the tree are not searched.
                       For Each _CPLevel_Child_Element In MyParentElement.ChildNodes

                           ' String.Equals is an ordinal, case-sensitive match on the element's
                           ' qualified name, so innerFunction or a prefixed name is skipped.
                           If _CPLevel_Child_Element.Name.Equals("InnerFunction") Then
                               ' The Try covers the whole function element. If any conversion
                               ' throws, nothing from this element reaches the result, and any
                               ' CPLevel from an earlier element stays the return value.
                               Try
                                   ' An InnerFunction with no child nodes produces no CPLevel at
                                   ' all, and the loop moves on to the next sibling.
                                   If _CPLevel_Child_Element.ChildNodes Is Nothing Then
                                       Continue For
                                   End If
                                   If _CPLevel_Child_Element.ChildNodes.Count <= 0 Then
                                       Continue For
                                   End If
                                   ' A fresh function object is made for each InnerFunction
                                   ' element and filled field by field from its children before it
                                   ' is attached to a level.
                                   Dim _CPInnerFunctionElem As New CPInnerFunction
                                   Dim _CPInnerFunctionParameterElem As System.Xml.XmlElement
                                   Dim _CPInnerFunctionParameter As CPInnerFunctionParameter
                                   Dim _CPInnerFunctionParameterChildElem As System.Xml.XmlElement
                                   ' Reused for every field; each case reassigns it before
                                   ' reading, so no value carries over from one field to the next.
                                   Dim _CDataSect As System.Xml.XmlCDataSection
                                   ' Children may come in any order. Names not listed fall through
                                   ' the Select Case untouched, and a name that appears twice is
                                   ' overwritten by its later occurrence.
                                   For Each _CPInnerFunctionChildElement As System.Xml.XmlElement In _CPLevel_Child_Element.ChildNodes
                                       Select Case _CPInnerFunctionChildElement.Name
                                           ' Each scalar field follows the same pattern: it sets a
                                           ' default when the node has no children, then takes the
                                           ' first child node's value if that node is a CDATA
                                           ' section. Plain text that is not wrapped in CDATA is
                                           ' not read, so the property keeps the value it already
                                           ' had.
                                           Case "FunctionIsLocal"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionIsLocal = False
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionIsLocal = False
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   ' XmlConvert.ToBoolean accepts true, false, 1 and 0
                                                   ' after trimming whitespace. Anything else, such as
                                                   ' yes, raises FormatException, which drops this
                                                   ' whole InnerFunction through the catch.
                                                   _CPInnerFunctionElem.FunctionIsLocal = System.Xml.XmlConvert.ToBoolean(_CDataSect.Value)
                                               End If
                                           Case "FunctionItemName"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionItemName = ""
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionItemName = ""
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   ' CDATA text is taken verbatim, including any
                                                   ' surrounding whitespace; no trimming or validation
                                                   ' happens at load.
                                                   _CPInnerFunctionElem.FunctionItemName = _CDataSect.Value
                                               End If
                                           Case "FunctionName"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionName = ""
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionName = ""
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   _CPInnerFunctionElem.FunctionName = _CDataSect.Value
                                               End If
                                           Case "FunctionStandardOrder"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionStandardOrder = False
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionStandardOrder = False
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   ' Parsed the same way as FunctionIsLocal, so 1 gives
                                                   ' True and false gives False.
                                                   _CPInnerFunctionElem.FunctionStandardOrder = System.Xml.XmlConvert.ToBoolean(_CDataSect.Value)
                                               End If
                                           Case "FunctionExpression"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionExpression = ""
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionExpression = ""
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   _CPInnerFunctionElem.FunctionExpression = _CDataSect.Value
                                               End If
                                           ' The XML name carries a Function prefix, but the value
                                           ' lands in the WithExpression property.
                                           Case "FunctionWithExpression"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.WithExpression = ""
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.WithExpression = ""
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   _CPInnerFunctionElem.WithExpression = _CDataSect.Value
                                               End If
                                           Case "FunctionHelperExpression"
                                               If _CPInnerFunctionChildElement.ChildNodes Is Nothing Then _CPInnerFunctionElem.FunctionHelperExpression = ""
                                               If _CPInnerFunctionChildElement.ChildNodes.Count <= 0 Then _CPInnerFunctionElem.FunctionHelperExpression = ""
                                               If TypeOf _CPInnerFunctionChildElement.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                   _CDataSect = CType(_CPInnerFunctionChildElement.ChildNodes(0), System.Xml.XmlCDataSection)
                                                   _CPInnerFunctionElem.FunctionHelperExpression = _CDataSect.Value
                                               End If


                                           ' The parameter list is the only nested structure read
                                           ' here. Each child element of it becomes one parameter,
                                           ' whatever that child's own name is.
                                           Case "QueryAxisFunctionParameters"

                                               ' An absent or childless parameter list adds
                                               ' nothing, leaving FunctionParameters as the new
                                               ' CPInnerFunction had it.
                                               If _CPInnerFunctionChildElement.ChildNodes IsNot Nothing AndAlso _CPInnerFunctionChildElement.ChildNodes.Count > 0 Then

                                                   For Each _CPInnerFunctionParameterElem In _CPInnerFunctionChildElement.ChildNodes

                                                       ' A parameter element with no children is skipped
                                                       ' and adds nothing to FunctionParameters.
                                                       If _CPInnerFunctionParameterElem.ChildNodes IsNot Nothing Then
                                                           If _CPInnerFunctionParameterElem.ChildNodes.Count > 0 Then
                                                               ' A new object for each parameter element keeps
                                                               ' parameters from sharing field values.
                                                               _CPInnerFunctionParameter = New CPInnerFunctionParameter
                                                               ' Same shape as the function fields: each known
                                                               ' child name sets one property, and other names are
                                                               ' ignored.
                                                               For Each _CPInnerFunctionParameterChildElem In _CPInnerFunctionParameterElem.ChildNodes
                                                                   Select Case _CPInnerFunctionParameterChildElem.Name
                                                                       ' Accepts either a digit or an enumeration member
                                                                       ' name, so both stored forms load to the same
                                                                       ' number.
                                                                       Case "ParameterExpressionConnector"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterExpressionConnector = 0
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterExpressionConnector = 0

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               ' Example: 3 and Plus both give 3, and DivideBy
                                                                               ' gives 4. A value of 5 or an unknown word falls to
                                                                               ' Case Else and gives 0, the same as None.
                                                                               Select Case _CDataSect.Value
                                                                                   Case "0" : _CPInnerFunctionParameter.ParameterExpressionConnector = 0
                                                                                   Case "1" : _CPInnerFunctionParameter.ParameterExpressionConnector = 1
                                                                                   Case "2" : _CPInnerFunctionParameter.ParameterExpressionConnector = 2
                                                                                   Case "3" : _CPInnerFunctionParameter.ParameterExpressionConnector = 3
                                                                                   Case "4" : _CPInnerFunctionParameter.ParameterExpressionConnector = 4
                                                                                   ' ToString on an enum member yields its name, so
                                                                                   ' these cases compare against names such as Minus
                                                                                   ' rather than numbers.
                                                                                   Case ParserParameterExpressionConnector.None.ToString : _CPInnerFunctionParameter.ParameterExpressionConnector = 0
                                                                                   Case ParserParameterExpressionConnector.Minus.ToString : _CPInnerFunctionParameter.ParameterExpressionConnector = 1
                                                                                   Case ParserParameterExpressionConnector.Multiply.ToString : _CPInnerFunctionParameter.ParameterExpressionConnector = 2
                                                                                   Case ParserParameterExpressionConnector.Plus.ToString : _CPInnerFunctionParameter.ParameterExpressionConnector = 3
                                                                                   Case ParserParameterExpressionConnector.DivideBy.ToString : _CPInnerFunctionParameter.ParameterExpressionConnector = 4
                                                                                   Case Else : _CPInnerFunctionParameter.ParameterExpressionConnector = 0
                                                                               End Select
                                                                           End If
                                                                       ' The expression is kept as raw CDATA text for later
                                                                       ' use; it is not parsed at load time.
                                                                       Case "ParameterExpression"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterExpression = ""
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterExpression = ""

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               _CPInnerFunctionParameter.ParameterExpression = _CDataSect.Value
                                                                           End If
                                                                       ' Stored as raw text like ParameterExpression, and
                                                                       ' later occurrences overwrite earlier ones.
                                                                       Case "ParameterMembersExpression"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterMembersExpression = ""
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterMembersExpression = ""

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               _CPInnerFunctionParameter.ParameterMembersExpression = _CDataSect.Value
                                                                           End If
                                                                       Case "ParameterIsNumeric"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterIsNumeric = False
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterIsNumeric = False

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               ' XmlConvert.ToBoolean rules apply here too, so a
                                                                               ' value other than true, false, 1 or 0 throws, and
                                                                               ' the whole enclosing function is discarded.
                                                                               _CPInnerFunctionParameter.ParameterIsNumeric = System.Xml.XmlConvert.ToBoolean(_CDataSect.Value)
                                                                           End If
                                                                       ' Digits 0 to 9 map straight through, but names only
                                                                       ' reach 6: Different 0, Equal 1, Greater 2,
                                                                       ' GreaterEqual 3, Less 4, LessEqual 5, None 6.
                                                                       Case "ParameterOperator"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterOperator = 0
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterOperator = 0

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               Select Case _CDataSect.Value
                                                                                   Case "0" : _CPInnerFunctionParameter.ParameterOperator = 0
                                                                                   Case "1" : _CPInnerFunctionParameter.ParameterOperator = 1
                                                                                   Case "2" : _CPInnerFunctionParameter.ParameterOperator = 2
                                                                                   Case "3" : _CPInnerFunctionParameter.ParameterOperator = 3
                                                                                   Case "4" : _CPInnerFunctionParameter.ParameterOperator = 4
                                                                                   Case "5" : _CPInnerFunctionParameter.ParameterOperator = 5
                                                                                   Case "6" : _CPInnerFunctionParameter.ParameterOperator = 6
                                                                                   Case "7" : _CPInnerFunctionParameter.ParameterOperator = 7
                                                                                   Case "8" : _CPInnerFunctionParameter.ParameterOperator = 8
                                                                                   Case "9" : _CPInnerFunctionParameter.ParameterOperator = 9
                                                                                   Case ParserParameterOperator.Different.ToString : _CPInnerFunctionParameter.ParameterOperator = 0
                                                                                   Case ParserParameterOperator.Equal.ToString : _CPInnerFunctionParameter.ParameterOperator = 1
                                                                                   Case ParserParameterOperator.Greater.ToString : _CPInnerFunctionParameter.ParameterOperator = 2
                                                                                   Case ParserParameterOperator.GreaterEqual.ToString : _CPInnerFunctionParameter.ParameterOperator = 3
                                                                                   Case ParserParameterOperator.Less.ToString : _CPInnerFunctionParameter.ParameterOperator = 4
                                                                                   Case ParserParameterOperator.LessEqual.ToString : _CPInnerFunctionParameter.ParameterOperator = 5
                                                                                   Case ParserParameterOperator.None.ToString : _CPInnerFunctionParameter.ParameterOperator = 6
                                                                                   ' Unrecognised text gives 0, which is also what
                                                                                   ' Different maps to, so an unrecognised value loads
                                                                                   ' the same as Different. Example: 12 gives 0 and
                                                                                   ' GreaterEqual gives 3.
                                                                                   Case Else : _CPInnerFunctionParameter.ParameterOperator = 0
                                                                               End Select
                                                                           End If
                                                                       ' A childless node sets 0 before the CDATA value is
                                                                       ' read.
                                                                       Case "ParameterValueNumeric"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterValueNumeric = 0
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterValueNumeric = 0

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               _CPInnerFunctionParameter.ParameterValueNumeric = System.Xml.XmlConvert.ToDouble(_CDataSect.Value)
                                                                           End If
                                                                       ' Raw text again, read only from a CDATA first
                                                                       ' child.
                                                                       Case "ParameterValueExpression"
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes Is Nothing Then _CPInnerFunctionParameter.ParameterValueExpression = ""
                                                                           If _CPInnerFunctionParameterChildElem.ChildNodes.Count <= 0 Then _CPInnerFunctionParameter.ParameterValueExpression = ""

                                                                           If TypeOf _CPInnerFunctionParameterChildElem.ChildNodes(0) Is System.Xml.XmlCDataSection Then
                                                                               _CDataSect = CType(_CPInnerFunctionParameterChildElem.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                               _CPInnerFunctionParameter.ParameterValueExpression = _CDataSect.Value
                                                                           End If
                                                                   End Select
                                                               Next
                                                               ' Appended only after all of its fields are read, so
                                                               ' FunctionParameters follows document order.
                                                               If _CPInnerFunctionParameter IsNot Nothing Then
                                                                   _CPInnerFunctionElem.FunctionParameters.Add(_CPInnerFunctionParameter)
                                                               End If
                                                           End If
                                                       End If

                                                   Next
                                               End If


                                       End Select
                                   Next
                                   ' Reached only when every child of this InnerFunction was read
                                   ' without an exception, so a partially read function is never
                                   ' attached to a level.
                                   If _CPInnerFunctionElem IsNot Nothing Then
                                       ' Chaining: the first function builds on MyLevel, and each
                                       ' later one builds on the level made for the previous
                                       ' function.
                                       If _CPLevelToUpdate IsNot Nothing Then
                                           _CPLevel = New CPLevel(_CPLevelToUpdate, True, True)
                                       Else
                                           _CPLevel = New CPLevel(MyLevel, True, True)
                                       End If
                                       ' Set after construction, so the returned level holds the
                                       ' function read from this element.
                                       _CPLevel.CPInnerFunction = _CPInnerFunctionElem
                                       ' Remembered so that a following InnerFunction builds its
                                       ' level on this one.
                                       _CPLevelToUpdate = _CPLevel
                                   End If
                               Catch ex As Exception

                               End Try
                           End If

                       Next _CPLevel_Child_Element
                   End If
               End If
           End If

           ' Nothing when no InnerFunction was read, so callers must handle that case.
           Return _CPLevel


       End Function

#End Region

#End Region

#End Region

#End Region

End Class

#End Region
