' Rebuilds the row-axis hierarchy settings of a query from its XML item document, turning each
' stored CPHeirarchy element into a CPHeirarchy object with its inner functions and their
' parameters. The RowCPHeirarchies element is cached in mvarItemRowCPHeirarchies under
' mvarItemRoot. When it is absent it is created with UseGenerate set to false, and the document is
' written to ItemFile at once. The UseGenerate attribute is read into the shared
' mvarUseRowGenerate flag, hierarchy names are resolved against Cube, and each property value is
' taken from a CDATA section, with connector and operator codes translated into enum members.
' QueryDocument, mvarItemRoot and Cube must be set before the call.
#Region "Namespaces"
Imports System
Imports System.Xml
Imports System.Xml.XPath
Imports System.Data.OleDb
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports CPInnerFunctionConnector = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction.CPInnerFunctionConnector
Imports CPInnerFunctionOperator = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunction.CPInnerFunctionOperator
#End Region

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

#Region "Public methods"

#Region "ILocalization"

    ''' <summary>
    ''' Reads the stored row hierarchies and returns them as a new CPHeirarchies collection. The
    ''' result is never Nothing; it is empty when there is no document or nothing usable was stored.
    ''' When a document is loaded, a call also changes state: it may create and save the
    ''' RowCPHeirarchies element, and it always rewrites mvarUseRowGenerate.
    ''' </summary>
    Public Function GetRowCPHeirarchies() As CPHeirarchies

        ' Created up front so that both return paths hand back a collection, empty or filled,
        ' rather than Nothing.
        Dim CPHeirarchiesCollection As New CPHeirarchies

        ' With no document loaded there is nothing to read or create, so the empty collection is
        ' returned and mvarUseRowGenerate keeps its earlier value.
        If QueryDocument Is Nothing Then
            Return CPHeirarchiesCollection
        End If

        ' Runs the first time a document without row settings is read. The element is built,
        ' attached under mvarItemRoot and cached, so later calls reuse it instead of searching the
        ' document. mvarItemRoot must already point at the root element, or AppendChild is called
        ' on Nothing.
        If mvarItemRowCPHeirarchies Is Nothing Then
            mvarItemRowCPHeirarchies = QueryDocument.CreateElement("RowCPHeirarchies")
            ' XmlConvert.ToString(False) writes the lowercase text false, which the
            ' XmlConvert.ToBoolean call below reads back, so a new element leaves row generation
            ' off.
            mvarItemRowCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(False))
            mvarItemRoot.AppendChild(mvarItemRowCPHeirarchies)
            ' The new element is persisted immediately, so even a pure read on a fresh query
            ' writes ItemFile to disk. A save exception reaches the caller, since it is outside
            ' any Try.
            QueryDocument.Save(ItemFile)
        End If

        ' Reset before parsing, so a missing, empty or unreadable UseGenerate attribute yields
        ' False instead of the value left by an earlier call or another document.
        mvarUseRowGenerate = False

        If mvarItemRowCPHeirarchies.Attributes IsNot Nothing AndAlso mvarItemRowCPHeirarchies.Attributes.Count > 0 Then
            If mvarItemRowCPHeirarchies.Attributes("UseGenerate") IsNot Nothing AndAlso mvarItemRowCPHeirarchies.Attributes("UseGenerate").Value IsNot Nothing Then
                Try
                    ' XmlConvert.ToBoolean accepts only true, false, 1 or 0, with surrounding
                    ' whitespace trimmed. Example: 1 gives True, while True with a capital letter
                    ' throws, and the Catch below turns that into False.
                    mvarUseRowGenerate = XmlConvert.ToBoolean(mvarItemRowCPHeirarchies.Attributes("UseGenerate").Value)
                Catch ex As Exception
                    mvarUseRowGenerate = False
                End Try
            End If
        End If

        ' An empty RowCPHeirarchies element, such as the one just created above, skips the loop,
        ' and the method returns an empty collection.
        If mvarItemRowCPHeirarchies.ChildNodes IsNot Nothing AndAlso mvarItemRowCPHeirarchies.ChildNodes.Count > 0 Then

            ' Each child is cast to XmlElement as the loop advances, and this loop has no Try of
            ' its own. A child of another node type, such as an XML comment, raises
            ' InvalidCastException out of the method.
            For Each CurrentHeirarchyElement As XmlElement In mvarItemRowCPHeirarchies.ChildNodes

                ' The explicit initializers matter: in Visual Basic a local declared inside a loop
                ' body without one keeps its value between iterations. Here a child that fails the
                ' checks below starts with an empty name instead of reusing the previous
                ' hierarchy's name.
                Dim strHeirarchyUniqueName As String = ""
                Dim CurrentHeirarchy As Heirarchy = Nothing
                Dim CPHeirarchy As CPHeirarchy = Nothing

                Dim CurrentCPInnerFunctionsElement As XmlNode = Nothing

                ' An entry counts only if it is named CPHeirarchy and has both attributes and
                ' child nodes. An entry with another element name, or with a unique name but no
                ' children, leaves the name empty and is skipped.
                If CurrentHeirarchyElement.Name.Equals("CPHeirarchy") AndAlso CurrentHeirarchyElement.Attributes IsNot Nothing AndAlso CurrentHeirarchyElement.Attributes.Count > 0 AndAlso _
                    CurrentHeirarchyElement.ChildNodes IsNot Nothing AndAlso CurrentHeirarchyElement.ChildNodes.Count > 0 Then

                    ' The unique name is taken exactly as written, without trimming.
                    If CurrentHeirarchyElement.Attributes("HeirarchyUniqueName") IsNot Nothing AndAlso CurrentHeirarchyElement.Attributes("HeirarchyUniqueName").Value IsNot Nothing Then
                        strHeirarchyUniqueName = CurrentHeirarchyElement.Attributes("HeirarchyUniqueName").Value
                    End If
                End If

                ' The stored unique name is resolved against the current Cube. When no hierarchy
                ' comes back, the entry is dropped without error and none of its functions reach
                ' the result.
                If strHeirarchyUniqueName <> "" Then CurrentHeirarchy = Cube.HeirarchyFromUniqueName(strHeirarchyUniqueName)

                If CurrentHeirarchy IsNot Nothing Then

                    ' The CPHeirarchy wraps the resolved cube hierarchy and collects the inner
                    ' functions parsed below.
                    CPHeirarchy = New CPHeirarchy(CurrentHeirarchy)

                    ' SelectSingleNode with this relative XPath returns the first direct child
                    ' named InnerFunctions, or Nothing when there is none; any later
                    ' InnerFunctions siblings are ignored.
                    CurrentCPInnerFunctionsElement = CurrentHeirarchyElement.SelectSingleNode("InnerFunctions")

                    ' Any exception inside this Try is swallowed by the empty Catch. A bad boolean
                    ' or number, a non-element child, or a failure in PrepareWithMembers stops
                    ' parsing of this hierarchy's functions at that point. Functions added before
                    ' it are kept, and the outer loop moves on to the next hierarchy.
                    Try

                        ' Exit Try jumps past End Try. A hierarchy with no InnerFunctions element,
                        ' or with an empty one, ends up with no functions and is not added to the
                        ' result.
                        If CurrentCPInnerFunctionsElement Is Nothing Then Exit Try
                        If CurrentCPInnerFunctionsElement.ChildNodes Is Nothing Then Exit Try
                        If CurrentCPInnerFunctionsElement.ChildNodes.Count <= 0 Then Exit Try

                        ' Every child is cast to XmlElement, so a non-element child throws here
                        ' and is caught by the surrounding Try.
                        For Each CurrentInnerFunctionElement As XmlElement In CurrentCPInnerFunctionsElement.ChildNodes

                            ' Children with other element names are skipped silently.
                            If CurrentInnerFunctionElement.Name.Equals("InnerFunction") Then

                                ' An InnerFunction with no children does not just skip itself:
                                ' Exit Try leaves the whole loop, so every later InnerFunction of
                                ' this hierarchy is ignored too. Example: with three InnerFunction
                                ' elements where the second is empty, only the first is kept.
                                If CurrentInnerFunctionElement.ChildNodes Is Nothing Then Exit Try
                                If CurrentInnerFunctionElement.ChildNodes.Count <= 0 Then Exit Try

                                ' A fresh object is created for each InnerFunction element;
                                ' properties whose elements are absent keep whatever the
                                ' CPInnerFunction constructor sets.
                                Dim CPInnerFunction As New CPInnerFunction

                                ' Each child of an InnerFunction is one named property holding its
                                ' value in a CDATA section, except QueryAxisFunctionParameters,
                                ' which holds nested parameter elements.
                                For Each CurrentInnerFunctionPropertyElement As XmlElement In CurrentInnerFunctionElement.ChildNodes

                                    ' Property elements are matched by exact, case-sensitive name
                                    ' and may appear in any order. Unknown names are ignored, and
                                    ' a repeated name overwrites the earlier value, so the last
                                    ' one wins.
                                    Select Case CurrentInnerFunctionPropertyElement.Name
                                        ' Each scalar property follows the same pattern. An
                                        ' element with no children resets the property to its
                                        ' empty value, and only a CDATA section as the first child
                                        ' supplies a value. Plain text content, or a first child
                                        ' of any other node type, is not read and leaves the
                                        ' property unchanged.
                                        Case "FunctionIsLocal"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionIsLocal = False
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionIsLocal = False
                                            End If
                                            ' The CDATA text must be true, false, 1 or 0. Anything
                                            ' else makes XmlConvert.ToBoolean throw, which ends
                                            ' this hierarchy's function parsing through the outer
                                            ' Catch.
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionIsLocal = XmlConvert.ToBoolean(xmlcds.Value)
                                            End If
                                        ' The item name is copied verbatim from the CDATA,
                                        ' including any whitespace.
                                        Case "FunctionItemName"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionItemName = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionItemName = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionItemName = xmlcds.Value
                                            End If
                                        ' The function name is assigned as stored; nothing here
                                        ' checks it against known function names.
                                        Case "FunctionName"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionName = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionName = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionName = xmlcds.Value
                                            End If
                                        ' Follows the same boolean rules as FunctionIsLocal; for
                                        ' example, 0 gives False and 1 gives True.
                                        Case "FunctionStandardOrder"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionStandardOrder = False
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionStandardOrder = False
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionStandardOrder = XmlConvert.ToBoolean(xmlcds.Value)
                                            End If
                                        ' The expression text is assigned as stored; no parsing of
                                        ' it happens at this point.
                                        Case "FunctionExpression"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionExpression = xmlcds.Value
                                            End If
                                        ' The element is named FunctionWithExpression but fills
                                        ' the WithExpression property. Renaming either side stops
                                        ' existing files from loading this value.
                                        Case "FunctionWithExpression"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.WithExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.WithExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.WithExpression = xmlcds.Value
                                            End If
                                        ' Read with the same empty-or-CDATA rule as the other text
                                        ' properties.
                                        Case "FunctionHelperExpression"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes Is Nothing Then
                                                CPInnerFunction.FunctionHelperExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count <= 0 Then
                                                CPInnerFunction.FunctionHelperExpression = ""
                                            End If
                                            If CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 AndAlso CurrentInnerFunctionPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim xmlcds As XmlCDataSection = CType(CurrentInnerFunctionPropertyElement.ChildNodes(0), XmlCDataSection)
                                                CPInnerFunction.FunctionHelperExpression = xmlcds.Value
                                            End If
                                        ' Parameters are the only nested property: each child
                                        ' element of QueryAxisFunctionParameters becomes one
                                        ' CPInnerFunctionParameter. If this element appears more
                                        ' than once, each occurrence appends to FunctionParameters
                                        ' rather than replacing what is there.
                                        Case "QueryAxisFunctionParameters"
                                            If CurrentInnerFunctionPropertyElement.ChildNodes IsNot Nothing AndAlso CurrentInnerFunctionPropertyElement.ChildNodes.Count > 0 Then

                                                ' The children's element names are not checked, so
                                                ' any element here is read as a parameter. A
                                                ' non-element child throws on the cast, and the
                                                ' exception is caught by the outer Try.
                                                For Each CurrentParameterElement As XmlElement In CurrentInnerFunctionPropertyElement.ChildNodes

                                                    If CurrentParameterElement.ChildNodes IsNot Nothing Then
                                                        ' A parameter element with no children produces no
                                                        ' parameter and parsing continues. An empty
                                                        ' InnerFunction behaves differently: it stops the
                                                        ' whole function list.
                                                        If CurrentParameterElement.ChildNodes.Count > 0 Then

                                                            ' Fields whose elements are missing keep the values
                                                            ' set by the CPInnerFunctionParameter constructor.
                                                            Dim FunctionParameter As New CPInnerFunctionParameter

                                                            For Each CurrentParameterPropertyElement As XmlElement In CurrentParameterElement.ChildNodes

                                                                ' The same matching rules apply as for function
                                                                ' properties: exact names, any order, the last
                                                                ' duplicate wins, and unknown names are ignored.
                                                                Select Case CurrentParameterPropertyElement.Name
                                                                    Case "ParameterExpressionConnector"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorNone
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorNone
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            ' A connector is accepted as a numeric code 0 to 4
                                                                            ' or as a ParserParameterExpressionConnector member
                                                                            ' name, which Enum.ToString returns. Example: 2
                                                                            ' gives ConnectorOr, ConnectorAndNot gives
                                                                            ' ConnectorAndNot, and 5 or a lowercase name falls
                                                                            ' through to ConnectorNone.
                                                                            Select Case xmlcds.Value
                                                                                Case "0"
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorNone
                                                                                Case "1"
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorAnd
                                                                                Case "2"
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorOr
                                                                                Case "3"
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorAndNot
                                                                                Case "4"
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorOrNot
                                                                                ' Matching by name depends on the member names of
                                                                                ' ParserParameterExpressionConnector. Renaming one
                                                                                ' of them stops stored text values from matching,
                                                                                ' and those values then become ConnectorNone.
                                                                                Case ParserParameterExpressionConnector.ConnectorNone.ToString()
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorNone
                                                                                Case ParserParameterExpressionConnector.ConnectorAnd.ToString()
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorAnd
                                                                                Case ParserParameterExpressionConnector.ConnectorOr.ToString()
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorOr
                                                                                Case ParserParameterExpressionConnector.ConnectorAndNot.ToString()
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorAndNot
                                                                                Case ParserParameterExpressionConnector.ConnectorOrNot.ToString()
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorOrNot
                                                                                ' Unrecognised text, including an empty CDATA
                                                                                ' section, defaults to ConnectorNone instead of
                                                                                ' throwing.
                                                                                Case Else
                                                                                    FunctionParameter.ParameterExpressionConnector = CPInnerFunctionConnector.ConnectorNone
                                                                            End Select
                                                                        End If
                                                                    ' The expression is copied verbatim from the CDATA;
                                                                    ' an element with no children gives an empty string.
                                                                    Case "ParameterExpression"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            FunctionParameter.ParameterExpression = xmlcds.Value
                                                                        End If
                                                                    ' Read independently of ParameterExpression, so one
                                                                    ' parameter can carry both values.
                                                                    Case "ParameterMembersExpression"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterMembersExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterMembersExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            FunctionParameter.ParameterMembersExpression = xmlcds.Value
                                                                        End If
                                                                    ' Uses XmlConvert.ToBoolean like the function flags.
                                                                    ' A value other than true, false, 1 or 0 throws and
                                                                    ' ends this hierarchy's parsing.
                                                                    Case "ParameterIsNumeric"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterIsNumeric = False
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterIsNumeric = False
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            FunctionParameter.ParameterIsNumeric = XmlConvert.ToBoolean(xmlcds.Value)
                                                                        End If
                                                                    Case "ParameterOperator"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNone
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNone
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            ' An operator is accepted either as its numeric code
                                                                            ' "0" to "9" (the number the writer stores) or as a
                                                                            ' ParserParameterOperator member name. Names are only
                                                                            ' matched for None through LessOrEqual; other names
                                                                            ' fall to Case Else and become OperatorNone.
                                                                            Select Case xmlcds.Value
                                                                                ' Numeric codes and names map onto different sets of
                                                                                ' CPInnerFunctionOperator members. Code 5 yields
                                                                                ' OperatorMore, while the name OperatorGreater
                                                                                ' yields OperatorGreater, and codes 6 to 9 have no
                                                                                ' name form. Example: 4 gives OperatorMoreOrEqual.
                                                                                Case "0"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNone
                                                                                Case "1"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorLess
                                                                                Case "2"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorLessOrEqual
                                                                                Case "3"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorEqual
                                                                                Case "4"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorMoreOrEqual
                                                                                Case "5"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorMore
                                                                                Case "6"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorDifferent
                                                                                Case "7"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNot
                                                                                Case "8"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNotIsEmpty
                                                                                Case "9"
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNotNull
                                                                                ' Select Case takes the first matching branch, so
                                                                                ' the digit cases above are tried before these
                                                                                ' names.
                                                                                Case ParserParameterOperator.OperatorNone.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNone
                                                                                Case ParserParameterOperator.OperatorEqual.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorEqual
                                                                                Case ParserParameterOperator.OperatorNotEqual.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNotEqual
                                                                                Case ParserParameterOperator.OperatorGreater.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorGreater
                                                                                Case ParserParameterOperator.OperatorGreaterOrEqual.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorGreaterOrEqual
                                                                                Case ParserParameterOperator.OperatorLess.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorLess
                                                                                Case ParserParameterOperator.OperatorLessOrEqual.ToString()
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorLessOrEqual
                                                                                ' Any other text, such as an unknown name or 10,
                                                                                ' becomes OperatorNone without an error.
                                                                                Case Else
                                                                                    FunctionParameter.ParameterOperator = CPInnerFunctionOperator.OperatorNone
                                                                            End Select
                                                                        End If
                                                                    ' An element with no children sets the value to
                                                                    ' zero.
                                                                    Case "ParameterValueNumeric"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterValueNumeric = 0
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterValueNumeric = 0
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            FunctionParameter.ParameterValueNumeric = XmlConvert.ToDouble(xmlcds.Value)
                                                                        End If
                                                                    ' The value expression is copied as stored and is
                                                                    ' independent of ParameterValueNumeric; both can be
                                                                    ' set on one parameter.
                                                                    Case "ParameterValueExpression"
                                                                        If CurrentParameterPropertyElement.ChildNodes Is Nothing Then
                                                                            FunctionParameter.ParameterValueExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count <= 0 Then
                                                                            FunctionParameter.ParameterValueExpression = ""
                                                                        End If
                                                                        If CurrentParameterPropertyElement.ChildNodes.Count > 0 AndAlso CurrentParameterPropertyElement.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                            Dim xmlcds As XmlCDataSection = CType(CurrentParameterPropertyElement.ChildNodes(0), XmlCDataSection)
                                                                            FunctionParameter.ParameterValueExpression = xmlcds.Value
                                                                        End If
                                                                End Select

                                                            Next

                                                            ' Parameters are appended in document order, so
                                                            ' FunctionParameters keeps the sequence in which the
                                                            ' parameter elements were stored.
                                                            If FunctionParameter IsNot Nothing Then
                                                                CPInnerFunction.FunctionParameters.Add(FunctionParameter)
                                                            End If

                                                        End If
                                                    End If

                                                Next

                                            End If
                                    End Select

                                Next

                                ' Each function that reaches this point is added, even one whose
                                ' property elements were all unknown or empty.
                                If CPInnerFunction IsNot Nothing Then
                                    ' PrepareWithMembers runs only after all properties and
                                    ' parameters are filled, so it sees the complete function, and
                                    ' it receives the same Cube used to resolve the hierarchy. If
                                    ' it throws, the outer Catch takes over and this function is
                                    ' not added.
                                    CPInnerFunction.PrepareWithMembers(Cube)
                                    CPHeirarchy.CPInnerFunctions.Add(CPInnerFunction, True)
                                End If

                            End If

                        Next

                    Catch ex As Exception

                    End Try

                    ' Hierarchies without parsed functions are dropped. A stored hierarchy whose
                    ' first function failed to parse therefore never appears in the result, even
                    ' though its name resolved.
                    If CPHeirarchy IsNot Nothing AndAlso CPHeirarchy.CPInnerFunctions.Count > 0 Then
                        CPHeirarchiesCollection.Add(CPHeirarchy)
                    End If

                End If

            Next

        End If

        ' Hierarchies appear in the order of their elements in RowCPHeirarchies; entries that
        ' could not be resolved or parsed are simply missing.
        Return CPHeirarchiesCollection

    End Function

#End Region

#End Region

End Class
