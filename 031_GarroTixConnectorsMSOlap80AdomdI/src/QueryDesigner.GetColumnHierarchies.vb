' Rebuilds the column-axis hierarchy definitions of a query from the XML query document. Each
' stored CPHeirarchy element becomes a CPHeirarchy object tied to a hierarchy of Cube, carrying
' its inner functions and their parameters. The method shares state with the rest of the partial
' class: QueryDocument, mvarItemRoot, ItemFile, Cube and the cached element
' mvarItemColumnCPHeirarchies, which it creates and saves when that field is still empty. Along
' the way it also sets mvarUseColumnGenerate from the stored UseGenerate attribute. Property
' values are read only from CDATA sections, and numeric or named codes are mapped onto the
' CPInnerFunction enums.
Imports GarroTix.Connectors.MSOlap80.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Common.Objects
Imports GarroTix.CommonErrorInfo
Imports GarroTix.Common.Exceptions
Imports GarroTix.Common.Server
Imports GarroTix.Utilities
Imports System.Xml

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

    ''' <summary>
    ''' Builds a fresh collection on every call from the current XML, so two calls give separate
    ''' collections; apart from the one-time creation of the container element, the XML is only read
    ''' here.
    ''' </summary>
    Public Function GetColumnCPHeirarchies() As CPHeirarchies
        ' The collection starts empty, and that empty collection is what callers get when there is
        ' no document, no stored hierarchy, or none that resolves and carries inner functions.
        Dim CPHeirarchies As New CPHeirarchies
        ' Without a loaded document there is nothing to read or create, so the empty collection is
        ' returned before any field is touched, and mvarUseColumnGenerate keeps whatever value it
        ' had.
        If QueryDocument Is Nothing Then Return CPHeirarchies

        ' Item is declared once outside the loop and reassigned for each resolved hierarchy; it is
        ' only added to the result in the same pass that created it.
        Dim Item As CPHeirarchy
        ' When the field holds no element yet, an empty ColumnCPHeirarchies element is created,
        ' attached and written to disk, and later calls reuse the element cached in the field.
        If mvarItemColumnCPHeirarchies Is Nothing Then
            mvarItemColumnCPHeirarchies = QueryDocument.CreateElement("ColumnCPHeirarchies")
            ' The current in-memory flag is written as the attribute, so the read further down
            ' returns the same value; for example True is stored as "true" and read back as True.
            mvarItemColumnCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(mvarUseColumnGenerate))
            ' Appending to mvarItemRoot before saving is what puts the new element into the saved
            ' file; it holds no hierarchies until other code adds children to it.
            mvarItemRoot.AppendChild(mvarItemColumnCPHeirarchies)
            ' Saves the whole QueryDocument to ItemFile, so this reading method writes the file
            ' the first time it has to create the container.
            QueryDocument.Save(ItemFile)
        End If
        ' The flag is cleared first so that a missing, empty or unreadable UseGenerate attribute
        ' leaves it False instead of keeping an earlier value.
        mvarUseColumnGenerate = False
        If mvarItemColumnCPHeirarchies.Attributes IsNot Nothing AndAlso mvarItemColumnCPHeirarchies.Attributes.Count > 0 Then
            ' The string indexer of XmlAttributeCollection gives Nothing for an absent attribute,
            ' which is why each lookup is checked before its Value is read.
            If mvarItemColumnCPHeirarchies.Attributes("UseGenerate") IsNot Nothing AndAlso mvarItemColumnCPHeirarchies.Attributes("UseGenerate").Value IsNot Nothing Then
                Try
                    ' XmlConvert.ToBoolean accepts "true", "false", "1" and "0"; other text such
                    ' as "True" or "yes" throws a FormatException.
                    mvarUseColumnGenerate = XmlConvert.ToBoolean(mvarItemColumnCPHeirarchies.Attributes("UseGenerate").Value)
                Catch ex As Exception
                    ' A malformed value is treated the same as a missing one, so the flag ends up
                    ' False.
                    mvarUseColumnGenerate = False
                End Try
            End If
        End If

        ' With no children there is nothing to resolve, and the empty collection is returned
        ' without further changes to the document.
        If mvarItemColumnCPHeirarchies.ChildNodes IsNot Nothing AndAlso mvarItemColumnCPHeirarchies.ChildNodes.Count > 0 Then
            ' Each child is one stored hierarchy, processed in document order, so the result keeps
            ' the stored order of the entries that survive the checks below.
            For Each ItemHeirarchy As XmlElement In mvarItemColumnCPHeirarchies.ChildNodes
                ' Reset on every pass so a name from an earlier entry never carries over into an
                ' entry that has none.
                Dim HeirarchyUniqueName As String = ""
                Dim ItemHeirarchyDimension As Heirarchy = Nothing
                Dim InnerFunctions As XmlNode = Nothing
                ' An entry is only read when it is named CPHeirarchy and has at least one
                ' attribute and one child node; anything else leaves the name empty and the entry
                ' is skipped.
                If ItemHeirarchy.Name.Equals("CPHeirarchy") AndAlso ItemHeirarchy.Attributes IsNot Nothing AndAlso ItemHeirarchy.Attributes.Count > 0 AndAlso ItemHeirarchy.ChildNodes IsNot Nothing AndAlso ItemHeirarchy.ChildNodes.Count > 0 Then
                    If ItemHeirarchy.Attributes("HeirarchyUniqueName") IsNot Nothing AndAlso ItemHeirarchy.Attributes("HeirarchyUniqueName").Value IsNot Nothing Then
                        HeirarchyUniqueName = ItemHeirarchy.Attributes("HeirarchyUniqueName").Value
                    End If
                End If
                ' The stored unique name is looked up against the current Cube; when the lookup
                ' yields Nothing the entry is dropped without error.
                If HeirarchyUniqueName <> "" Then ItemHeirarchyDimension = Cube.HeirarchyFromUniqueName(HeirarchyUniqueName)
                If ItemHeirarchyDimension IsNot Nothing Then
                    ' The new CPHeirarchy wraps the resolved cube hierarchy, and the inner
                    ' functions read below are added to it.
                    Item = New CPHeirarchy(ItemHeirarchyDimension)
                    ' SelectSingleNode with a bare name finds the first direct child element
                    ' called InnerFunctions; other children of the entry are ignored.
                    InnerFunctions = ItemHeirarchy.SelectSingleNode("InnerFunctions")
                    ' All parsing for this hierarchy runs inside one Try. An exception, such as
                    ' from a bad boolean or number, stops reading its remaining inner functions
                    ' but keeps those already added, and the loop moves on to the next hierarchy.
                    Try
                        ' Exit Try leaves the block without error and jumps straight to the check
                        ' that decides whether the hierarchy is added.
                        If InnerFunctions Is Nothing OrElse InnerFunctions.ChildNodes Is Nothing OrElse InnerFunctions.ChildNodes.Count <= 0 Then
                            Exit Try
                        End If
                        For Each ItemInnerFunction As XmlElement In InnerFunctions.ChildNodes
                            ' Children with any other name are passed over, so only InnerFunction
                            ' elements produce functions.
                            If ItemInnerFunction.Name.Equals("InnerFunction") Then
                                If ItemInnerFunction.ChildNodes Is Nothing OrElse ItemInnerFunction.ChildNodes.Count <= 0 Then
                                    ' An InnerFunction element with no children also leaves the
                                    ' Try, so inner functions after it in the same list are not
                                    ' read for this hierarchy.
                                    Exit Try
                                End If
                                ' A new function starts with the defaults set by CPInnerFunction
                                ' itself; any property whose element is missing or not CDATA keeps
                                ' that default.
                                Dim InnerFunction As New CPInnerFunction
                                For Each ItemInnerFunctionProperty As XmlElement In ItemInnerFunction.ChildNodes
                                    ' Properties are matched by element name and may appear in any
                                    ' order; unrecognised names are ignored.
                                    Select Case ItemInnerFunctionProperty.Name
                                        Case "FunctionIsLocal"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                InnerFunction.FunctionIsLocal = False
                                            Else
                                                ' The type test is exact, so only a CDATA first
                                                ' child is read; a plain text node leaves the
                                                ' property at its default.
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    ' Parsed with XmlConvert, so "true" or "1" gives
                                                    ' True; any other text throws and is caught by the
                                                    ' outer Try.
                                                    InnerFunction.FunctionIsLocal = XmlConvert.ToBoolean(ItemXmlCDataSection.Value)
                                                End If
                                            End If
                                        Case "FunctionItemName"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                ' An empty element sets an empty string explicitly
                                                ' rather than leaving the constructor default.
                                                InnerFunction.FunctionItemName = ""
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    InnerFunction.FunctionItemName = ItemXmlCDataSection.Value
                                                End If
                                            End If
                                        ' The string properties here follow one pattern: an empty
                                        ' element gives an empty string, and a CDATA child gives
                                        ' its text exactly as stored, without trimming.
                                        Case "FunctionName"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                InnerFunction.FunctionName = ""
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    InnerFunction.FunctionName = ItemXmlCDataSection.Value
                                                End If
                                            End If
                                        Case "FunctionStandardOrder"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                InnerFunction.FunctionStandardOrder = False
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    ' Same rules as FunctionIsLocal: "true" or "1" gives
                                                    ' True, and unparsable text ends reading this
                                                    ' hierarchy through the outer Try.
                                                    InnerFunction.FunctionStandardOrder = XmlConvert.ToBoolean(ItemXmlCDataSection.Value)
                                                End If
                                            End If
                                        Case "FunctionExpression"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                InnerFunction.FunctionExpression = ""
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    InnerFunction.FunctionExpression = ItemXmlCDataSection.Value
                                                End If
                                            End If
                                        Case "FunctionWithExpression"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                ' The stored element is named
                                                ' FunctionWithExpression, but it fills the
                                                ' WithExpression property.
                                                InnerFunction.WithExpression = ""
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    InnerFunction.WithExpression = ItemXmlCDataSection.Value
                                                End If
                                            End If
                                        Case "FunctionHelperExpression"
                                            If ItemInnerFunctionProperty.ChildNodes Is Nothing OrElse ItemInnerFunctionProperty.ChildNodes.Count <= 0 Then
                                                InnerFunction.FunctionHelperExpression = ""
                                            Else
                                                If ItemInnerFunctionProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                    Dim ItemXmlCDataSection As XmlCDataSection = ItemInnerFunctionProperty.ChildNodes(0)
                                                    InnerFunction.FunctionHelperExpression = ItemXmlCDataSection.Value
                                                End If
                                            End If
                                        ' Each child of this element is one parameter, and
                                        ' parameters are added to FunctionParameters in document
                                        ' order.
                                        Case "QueryAxisFunctionParameters"
                                            If ItemInnerFunctionProperty.ChildNodes IsNot Nothing AndAlso ItemInnerFunctionProperty.ChildNodes.Count > 0 Then
                                                For Each ItemParameter As XmlElement In ItemInnerFunctionProperty.ChildNodes
                                                    ' A parameter element with no children adds nothing,
                                                    ' so empty placeholders never become default
                                                    ' parameters.
                                                    If ItemParameter.ChildNodes IsNot Nothing AndAlso ItemParameter.ChildNodes.Count > 0 Then
                                                        ' Like the function, a parameter keeps its
                                                        ' constructor defaults for every child that is
                                                        ' missing or not CDATA.
                                                        Dim FunctionParameter As New CPInnerFunctionParameter
                                                        For Each ItemChild As XmlElement In ItemParameter.ChildNodes
                                                            ' Parameter children are matched by name in any
                                                            ' order; unknown names are skipped.
                                                            Select Case ItemChild.Name
                                                                Case "ParameterExpressionConnector"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.DEFAULT
                                                                    End If
                                                                    ' An element with no content gives DEFAULT;
                                                                    ' otherwise only a CDATA first child is mapped, and
                                                                    ' any other first child leaves the connector
                                                                    ' unchanged.
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.DEFAULT
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        Dim ParameterExpressionConnector As String = ItemXmlCDataSection.Value
                                                                        ' Stored connectors may be numeric codes or enum
                                                                        ' names: "2" and "Sum" both give Sum, and text that
                                                                        ' matches neither, such as "Or", gives DEFAULT.
                                                                        If ParameterExpressionConnector = "0" Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.DEFAULT
                                                                        ElseIf ParameterExpressionConnector = "1" Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.And
                                                                        ElseIf ParameterExpressionConnector = "2" Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.Sum
                                                                        ElseIf ParameterExpressionConnector = "3" Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.AndNot
                                                                        ElseIf ParameterExpressionConnector = "4" Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.XOR
                                                                        ElseIf ParameterExpressionConnector = ParserParameterExpressionConnector.DEFAULT.ToString Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.DEFAULT
                                                                        ElseIf ParameterExpressionConnector = ParserParameterExpressionConnector.And.ToString Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.And
                                                                        ElseIf ParameterExpressionConnector = ParserParameterExpressionConnector.Sum.ToString Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.Sum
                                                                        ElseIf ParameterExpressionConnector = ParserParameterExpressionConnector.AndNot.ToString Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.AndNot
                                                                        ElseIf ParameterExpressionConnector = ParserParameterExpressionConnector.XOR.ToString Then
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.XOR
                                                                        Else
                                                                            FunctionParameter.ParameterExpressionConnector = CPInnerFunction.CPInnerFunctionConnector.DEFAULT
                                                                        End If
                                                                    End If
                                                                Case "ParameterExpression"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterExpression = ""
                                                                    End If
                                                                    ' An empty element clears the expression; a CDATA
                                                                    ' child is taken as stored.
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        FunctionParameter.ParameterExpression = ""
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        FunctionParameter.ParameterExpression = ItemXmlCDataSection.Value
                                                                    End If
                                                                Case "ParameterMembersExpression"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterMembersExpression = ""
                                                                    End If
                                                                    ' Same pattern as ParameterExpression: empty content
                                                                    ' gives an empty string, and CDATA text is kept as
                                                                    ' stored.
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        FunctionParameter.ParameterMembersExpression = ""
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        FunctionParameter.ParameterMembersExpression = ItemXmlCDataSection.Value
                                                                    End If
                                                                Case "ParameterIsNumeric"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterIsNumeric = False
                                                                    End If
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        FunctionParameter.ParameterIsNumeric = False
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        ' Parsed with XmlConvert.ToBoolean, so text other
                                                                        ' than "true", "false", "1" or "0" throws and ends
                                                                        ' reading this hierarchy's inner functions.
                                                                        FunctionParameter.ParameterIsNumeric = XmlConvert.ToBoolean(ItemXmlCDataSection.Value)
                                                                    End If
                                                                Case "ParameterOperator"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator._none
                                                                    End If
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        ' An empty element gives _none, the operator meaning
                                                                        ' no comparison is set.
                                                                        FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator._none
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        Dim ParameterOperator As String = ItemXmlCDataSection.Value
                                                                        ' Operator codes "0" to "9" are the numbers the writer
                                                                        ' stores and reach every operator. The name branches
                                                                        ' below only cover _none through GreaterAndEqual; a
                                                                        ' stored name such as "Null" falls through to _none.
                                                                        If ParameterOperator = "0" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator._none
                                                                        ElseIf ParameterOperator = "1" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorLess
                                                                        ElseIf ParameterOperator = "2" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorLessOrEqual
                                                                        ElseIf ParameterOperator = "3" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorEqual
                                                                        ElseIf ParameterOperator = "4" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorMoreOrEqual
                                                                        ElseIf ParameterOperator = "5" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorMore
                                                                        ElseIf ParameterOperator = "6" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorDifferent
                                                                        ElseIf ParameterOperator = "7" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot
                                                                        ElseIf ParameterOperator = "8" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty
                                                                        ElseIf ParameterOperator = "9" Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull
                                                                        ElseIf ParameterOperator = ParserParameterOperator._none.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator._none
                                                                        ElseIf ParameterOperator = ParserParameterOperator.equal.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.equal
                                                                        ElseIf ParameterOperator = ParserParameterOperator.NotEqual.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.NotEqual
                                                                        ElseIf ParameterOperator = ParserParameterOperator.Less.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.Less
                                                                        ElseIf ParameterOperator = ParserParameterOperator.LessAndEqual.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.LessAndEqual
                                                                        ElseIf ParameterOperator = ParserParameterOperator.Greater.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.Greater
                                                                        ElseIf ParameterOperator = ParserParameterOperator.GreaterAndEqual.ToString Then
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.GreaterAndEqual
                                                                        Else
                                                                            FunctionParameter.ParameterOperator = CPInnerFunction.CPInnerFunctionOperator._none
                                                                        End If
                                                                    End If
                                                                Case "ParameterValueNumeric"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterValueNumeric = 0
                                                                    End If
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        ' An empty element gives zero rather than leaving
                                                                        ' the default value.
                                                                        FunctionParameter.ParameterValueNumeric = 0
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        FunctionParameter.ParameterValueNumeric = XmlConvert.ToDouble(ItemXmlCDataSection.Value)
                                                                    End If
                                                                Case "ParameterValueExpression"
                                                                    If ItemChild.ChildNodes Is Nothing Then
                                                                        FunctionParameter.ParameterValueExpression = ""
                                                                    End If
                                                                    If ItemChild.ChildNodes.Count <= 0 Then
                                                                        ' An empty element clears the value expression; a
                                                                        ' CDATA child is taken verbatim.
                                                                        FunctionParameter.ParameterValueExpression = ""
                                                                    ElseIf ItemChild.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                                        Dim ItemXmlCDataSection As XmlCDataSection = ItemChild.ChildNodes(0)
                                                                        FunctionParameter.ParameterValueExpression = ItemXmlCDataSection.Value
                                                                    End If
                                                            End Select
                                                        Next  'ItemChild As XmlElement In ItemParameter.ChildNodes
                                                        ' The parameter is added only after all its children
                                                        ' are read, so it arrives complete and in document
                                                        ' order.
                                                        If FunctionParameter IsNot Nothing Then InnerFunction.FunctionParameters.Add(FunctionParameter)
                                                    End If
                                                Next  'ItemParameter As XmlElement In ItemInnerFunctionProperty.ChildNodes
                                            End If
                                    End Select  '(ItemInnerFunctionProperty.Name)
                                Next  'ItemInnerFunctionProperty As XmlElement In ItemInnerFunction.ChildNodes
                                If InnerFunction IsNot Nothing Then
                                    ' PrepareWithMembers gets the same Cube that resolved the
                                    ' hierarchy and runs only after every property and parameter
                                    ' has been set.
                                    InnerFunction.PrepareWithMembers(Cube)
                                    ' A function joins the hierarchy only once it is fully read; a
                                    ' function whose parsing threw is never added.
                                    Item.CPInnerFunctions.Add(InnerFunction, True)
                                End If
                            End If
                        Next  'ItemInnerFunction As XmlElement In InnerFunctions.ChildNodes
                    Catch ex As Exception
                    End Try
                    ' Hierarchies that end up with no inner functions are left out, so a hierarchy
                    ' that resolves in the cube is not enough on its own to appear in the result.
                    If Item IsNot Nothing AndAlso Item.CPInnerFunctions.Count > 0 Then CPHeirarchies.Add(Item)
                End If
            Next  'ItemHeirarchy As XmlElement In mvarItemColumnCPHeirarchies.ChildNodes
        End If

        ' The collection holds only hierarchies that resolved and kept at least one inner
        ' function, in their stored order.
        Return CPHeirarchies
    End Function

End Class
