' Stores the column-axis calculated-property hierarchies of a query in the shared QueryDocument
' and saves that document to ItemFile. AddColumnCPHeirarchies keeps a single ColumnCPHeirarchies
' element under mvarItemRoot, creating it on first use. Each call empties and rebuilds that
' element from the given collection, so the saved XML matches the latest call rather than adding
' to earlier ones. Each hierarchy becomes a CPHeirarchy element keyed by its unique name, holding
' InnerFunctions with CDATA-wrapped property elements and an optional parameter list.
' QueryDocument, mvarItemRoot and ItemFile must be set before the call, and the UseGenerate choice
' is kept both in mvarUseColumnGenerate and as an attribute.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.BuildQueries
Imports System.Xml
Imports Microsoft.VisualBasic.DateAndTime

Partial Public Class QueryDesigner
    Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryBase
    Implements ILocalization

#Region "CalcProperties"
    ''' <summary>
    ''' Replaces the whole stored column set with MyCPHeirarchies and writes the file. A Nothing or
    ''' empty collection still saves, leaving an empty ColumnCPHeirarchies element, which clears any
    ''' hierarchies saved before.
    ''' </summary>
    Public Sub AddColumnCPHeirarchies(ByRef MyCPHeirarchies As CPHeirarchies, Optional ByVal MyUseGenerate As Boolean = False)
        ' The section is created lazily and cached in mvarItemColumnCPHeirarchies, so later calls
        ' reuse the same node instead of appending a second ColumnCPHeirarchies element to the
        ' root.
        If mvarItemColumnCPHeirarchies Is Nothing Then
            mvarItemColumnCPHeirarchies = QueryDocument.CreateElement("ColumnCPHeirarchies")
            mvarItemColumnCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(False))
            mvarItemRoot.AppendChild(mvarItemColumnCPHeirarchies)
        End If
        ' XmlElement.RemoveAll drops attributes as well as children, so the UseGenerate attribute
        ' set above is lost here and must be written again afterwards.
        If Not mvarItemColumnCPHeirarchies.ChildNodes Is Nothing Then
            If mvarItemColumnCPHeirarchies.ChildNodes.Count > 0 Then mvarItemColumnCPHeirarchies.RemoveAll()
        End If
        ' The field and the attribute are updated together so the in-memory flag and the saved XML
        ' agree. The attribute is written after the clearing step, because RemoveAll would
        ' otherwise erase it.
        mvarUseColumnGenerate = MyUseGenerate
        ' XmlConvert writes booleans in lowercase XML form, so the attribute reads "true" or
        ' "false".
        If MyUseGenerate Then mvarItemColumnCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(True)) Else mvarItemColumnCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(False))
        ' Both the Nothing and the empty case save at once, persisting the emptied section without
        ' building any nodes.
        If MyCPHeirarchies Is Nothing Then
            QueryDocument.Save(ItemFile)
        ElseIf MyCPHeirarchies.Count <= 0 Then
            QueryDocument.Save(ItemFile)
        Else
            Dim MyCPHeirarchy As CPHeirarchy
            Dim MyHeirarchyCPNode As XmlElement
            Dim MyInnerFunctionsNode As XmlElement
            Dim MyInnerFunctionNode As XmlElement
            Dim MyInnerFunctionParameterNode As XmlElement
            Dim MyInnerFunctionParameterElementNode As XmlElement
            Dim MyInnerFunctionParametersNode As XmlElement
            Dim aCDATASection As XmlCDataSection
            ' A hierarchy is written only when it has a Heirarchy object and at least one inner
            ' function. Entries that fail these checks are skipped and leave no trace in the file.
            For Each MyCPHeirarchy In MyCPHeirarchies
                ' Each hierarchy's node is attached to the section only after all its functions
                ' and parameters are built. An exception anywhere in one entry is swallowed, so
                ' that hierarchy is left out entirely and the loop carries on with the next one.
                Try
                    If Not MyCPHeirarchy.Heirarchy Is Nothing AndAlso MyCPHeirarchy.CPInnerFunctions.Count > 0 Then
                        MyHeirarchyCPNode = QueryDocument.CreateElement("CPHeirarchy")
                        '#Attributes
                        MyHeirarchyCPNode.SetAttribute("HeirarchyUniqueName", MyCPHeirarchy.Heirarchy.UniqueName)
                        '#Members
                        MyInnerFunctionsNode = QueryDocument.CreateElement("InnerFunctions")
                        ' Each inner function's properties are written as child elements whose
                        ' text is a CDATA section. Expression text is therefore stored verbatim,
                        ' without characters such as < or & being escaped.
                        For Each MyInnerFunction As CPInnerFunction In MyCPHeirarchy.CPInnerFunctions
                            MyInnerFunctionNode = QueryDocument.CreateElement("InnerFunction")
                            '#Properties
                            ''FunctionIsLocal
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionIsLocal")
                            ' The boolean is stored as the text "true" or "false" inside the
                            ' CDATA.
                            aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionIsLocal))
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionItemName
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionItemName")
                            aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionItemName)
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionName
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionName")
                            aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionName)
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionStandardOrder
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionStandardOrder")
                            ' XmlConvert gives a culture-invariant number, so an order of 3 is
                            ' stored as "3" whatever the machine locale.
                            aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionStandardOrder))
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionExpression
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionExpression")
                            aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionExpression)
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionWithExpression
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionWithExpression")
                            ' The element name FunctionWithExpression is filled from the
                            ' WithExpression property, so a reader must map it back to that
                            ' property.
                            aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunction.WithExpression)
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            ''FunctionHelperExpression
                            MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("FunctionHelperExpression")
                            aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionHelperExpression)
                            MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                            MyInnerFunctionNode.AppendChild(MyInnerFunctionParameterElementNode)
                            '#Functions
                            'FunctionParameters
                            If Not MyInnerFunction.FunctionParameters Is Nothing AndAlso MyInnerFunction.FunctionParameters.Count > 0 Then
                                ' The parameter container is written only when the function has at
                                ' least one parameter. Readers must therefore treat a missing
                                ' QueryAxisFunctionParameters element as an empty list.
                                MyInnerFunctionParametersNode = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                For Each MyInnerFunctionParameter As CPInnerFunctionParameter In MyInnerFunction.FunctionParameters
                                    MyInnerFunctionParameterNode = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                    '#Properties
                                    'ParameterExpressionConnector
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterExpressionConnector")
                                    ' The enum is cast to Integer before conversion, so the
                                    ' numeric value is stored rather than the member name. For
                                    ' example, a connector whose value is 2 is written as "2".
                                    aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyInnerFunctionParameter.ParameterExpressionConnector)))
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterExpression
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterExpression")
                                    aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunctionParameter.ParameterExpression)
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterIsNumeric
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterIsNumeric")
                                    ' This boolean sits beside both ParameterValueNumeric and
                                    ' ParameterValueExpression below. Both values are always
                                    ' written, whichever one the flag marks as in use.
                                    aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunctionParameter.ParameterIsNumeric))
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterOperator
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterOperator")
                                    ' As with the connector, the operator is stored as its
                                    ' underlying integer, so a reader must cast it back to the
                                    ' same enum type.
                                    aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyInnerFunctionParameter.ParameterOperator)))
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterValueNumeric
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterValueNumeric")
                                    ' The numeric value goes through XmlConvert, so its decimal
                                    ' separator is always a period. For example, 1.5 is stored as
                                    ' "1.5" even on a locale that uses a comma.
                                    aCDATASection = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunctionParameter.ParameterValueNumeric))
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterValueExpression
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterValueExpression")
                                    aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunctionParameter.ParameterValueExpression)
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'ParameterMembersExpression
                                    MyInnerFunctionParameterElementNode = QueryDocument.CreateElement("ParameterMembersExpression")
                                    aCDATASection = QueryDocument.CreateCDataSection(MyInnerFunctionParameter.ParameterMembersExpression)
                                    MyInnerFunctionParameterElementNode.AppendChild(aCDATASection)
                                    MyInnerFunctionParameterNode.AppendChild(MyInnerFunctionParameterElementNode)
                                    'Add ParameterNode to Parameters
                                    MyInnerFunctionParametersNode.AppendChild(MyInnerFunctionParameterNode)
                                Next
                                'Add Parameters to Function
                                MyInnerFunctionNode.AppendChild(MyInnerFunctionParametersNode)
                            End If
                            'Add Function to Functions
                            MyInnerFunctionsNode.AppendChild(MyInnerFunctionNode)
                        Next
                        ' InnerFunctions is attached only after every function has been added. The
                        ' hierarchy node itself joins the document only on the line after this
                        ' one.
                        MyHeirarchyCPNode.AppendChild(MyInnerFunctionsNode)
                        'Add Heirarchy to ColumnCPHeirarchies
                        mvarItemColumnCPHeirarchies.AppendChild(MyHeirarchyCPNode)
                    End If
                Catch ex As Exception

                End Try
            Next
            ' Saving once after the loop writes all the rebuilt hierarchies to ItemFile together,
            ' including the case where every entry was skipped and the section stays empty.
            QueryDocument.Save(ItemFile)
        End If
    End Sub
#End Region
End Class
