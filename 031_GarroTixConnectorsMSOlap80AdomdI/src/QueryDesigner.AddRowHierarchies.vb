' Persists the row-axis hierarchy selection of a query into the query XML document and saves that
' document to ItemFile. A single RowCPHeirarchies element under the document root is created on
' first use and reused afterwards. Each call empties it, rewrites its UseGenerate flag (also kept
' in mvarUseRowGenerate), and then adds one CPHeirarchy element per usable hierarchy. Inside each
' of these, every inner function and its optional parameters are written as child elements holding
' CDATA text.
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Xml

Imports GarroTix.Code.FileLibrary
Imports GarroTix.Code.LogFile
Imports GarroTix.Math.MiniGraph
Imports GarroTix.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommonDefinitions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CommonErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parsing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants

Imports GarroTix.Licensing.LicenseCheck


Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements Server.ILocalization

#Region "Declarations"


#End Region

#Region "Routines"

#Region "Row Heirarchies Routines"

    ''' <summary>
    ''' Replaces, rather than appends to, the stored row hierarchies, so calling it twice with the
    ''' same list leaves one copy, not two; the document is saved on every path through the method.
    ''' </summary>
    Public Sub AddRowCPHeirarchies(ByRef MyCPHeirarchies As CPHeirarchies, Optional ByVal MyUseGenerate As Boolean = False)

        ' The element is created lazily and cached in mvarItemRowCPHeirarchies, so later calls
        ' find it and skip straight to clearing it.
        If mvarItemRowCPHeirarchies Is Nothing Then
            mvarItemRowCPHeirarchies = QueryDocument.CreateElement("RowCPHeirarchies")

            mvarItemRowCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(False))

            mvarItemRoot.AppendChild(mvarItemRowCPHeirarchies)

        End If

        ' XmlElement.RemoveAll drops attributes as well as children, which removes UseGenerate
        ' too; that is why the flag is set again below on every call rather than only when the
        ' element is new.
        If (mvarItemRowCPHeirarchies.ChildNodes IsNot Nothing AndAlso mvarItemRowCPHeirarchies.ChildNodes.Count > 0) Then
            mvarItemRowCPHeirarchies.RemoveAll()

        End If

        ' The field and the UseGenerate attribute are kept in step here, so code that reads either
        ' one sees the value from the latest call.
        mvarUseRowGenerate = MyUseGenerate
        If MyUseGenerate Then
            mvarItemRowCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(True))
        Else
            mvarItemRowCPHeirarchies.SetAttribute("UseGenerate", XmlConvert.ToString(False))

        End If


        ' A Nothing or empty list still saves the document with an empty RowCPHeirarchies element,
        ' so an earlier selection is cleared from the file as well.
        If MyCPHeirarchies Is Nothing Then
            QueryDocument.Save(ItemFile)

        ElseIf MyCPHeirarchies.Count <= 0 Then
            QueryDocument.Save(ItemFile)

        Else
            For Each mvarCPHeirarchy As CPHeirarchy In MyCPHeirarchies
                Try
                    ' A hierarchy with no Heirarchy object or with zero inner functions is skipped
                    ' silently. If CPInnerFunctions is Nothing, reading Count throws, the Catch
                    ' below takes the exception, and that hierarchy is skipped as well.
                    If Not (mvarCPHeirarchy.Heirarchy Is Nothing OrElse mvarCPHeirarchy.CPInnerFunctions.Count <= 0) Then
                        ' The hierarchy element is built fully before it is attached at the end of
                        ' this block. An exception part-way through leaves nothing half-written in
                        ' the document, and the loop goes on to the next hierarchy.
                        Dim mvarHeirarchyElement As XmlElement = QueryDocument.CreateElement("CPHeirarchy")

                        mvarHeirarchyElement.SetAttribute("HeirarchyUniqueName", mvarCPHeirarchy.Heirarchy.UniqueName)

                        Dim mvarItemElement As XmlElement = QueryDocument.CreateElement("InnerFunctions")

                        ' Each InnerFunction gets its child elements in a fixed order:
                        ' FunctionIsLocal, FunctionItemName, FunctionName, FunctionStandardOrder,
                        ' FunctionExpression, FunctionWithExpression, FunctionHelperExpression,
                        ' and then optionally the parameters.
                        For Each mvarCPInnerFunction As CPInnerFunction In mvarCPHeirarchy.CPInnerFunctions
                            Dim mvarInnerFunctionElement As XmlElement = QueryDocument.CreateElement("InnerFunction")

                            Dim mvarItemInnerFunctionElement As XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                            ' Values go into CDATA sections so expression text containing
                            ' characters such as < or & is stored as written. XmlConvert turns a
                            ' Boolean into lowercase "true" or "false".
                            Dim mvarDataSection As XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(mvarCPInnerFunction.FunctionIsLocal))
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionItemName")
                            mvarDataSection = QueryDocument.CreateCDataSection(mvarCPInnerFunction.FunctionItemName)
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionName")
                            mvarDataSection = QueryDocument.CreateCDataSection(mvarCPInnerFunction.FunctionName)
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionStandardOrder")
                            mvarDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(mvarCPInnerFunction.FunctionStandardOrder))
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionExpression")
                            mvarDataSection = QueryDocument.CreateCDataSection(mvarCPInnerFunction.FunctionExpression)
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            ' The element name FunctionWithExpression differs from the source
                            ' property WithExpression, so anything that reads this XML must use
                            ' the element name.
                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionWithExpression")
                            mvarDataSection = QueryDocument.CreateCDataSection(mvarCPInnerFunction.WithExpression)
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            mvarItemInnerFunctionElement = QueryDocument.CreateElement("FunctionHelperExpression")
                            mvarDataSection = QueryDocument.CreateCDataSection(mvarCPInnerFunction.FunctionHelperExpression)
                            mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                            mvarInnerFunctionElement.AppendChild(mvarItemInnerFunctionElement)

                            ' The QueryAxisFunctionParameters element is written only when at
                            ' least one parameter exists, so a reader must accept inner functions
                            ' that lack it.
                            If (Not mvarCPInnerFunction.FunctionParameters Is Nothing AndAlso mvarCPInnerFunction.FunctionParameters.Count > 0) Then
                                Dim mvarItemParametersElement As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")

                                Dim mvarItemParameterElement As XmlElement
                                For Each mvarQueryAxisFunctionParameter As CPInnerFunctionParameter In mvarCPInnerFunction.FunctionParameters
                                    mvarItemParameterElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                    ' Enum values are stored as their integer value through CInt.
                                    ' For example, a connector whose underlying value is 2 is
                                    ' saved as "2", so renumbering the enum would change what
                                    ' existing saved files mean.
                                    mvarDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(mvarQueryAxisFunctionParameter.ParameterExpressionConnector)))
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterExpression")
                                    mvarDataSection = QueryDocument.CreateCDataSection(mvarQueryAxisFunctionParameter.ParameterExpression)
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                    mvarDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(mvarQueryAxisFunctionParameter.ParameterIsNumeric))
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterOperator")
                                    ' ParameterOperator follows the same integer encoding as the
                                    ' connector above.
                                    mvarDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(mvarQueryAxisFunctionParameter.ParameterOperator)))
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                    ' XmlConvert formats the numeric value independent of the
                                    ' current culture, so the decimal separator does not depend on
                                    ' machine settings.
                                    mvarDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(mvarQueryAxisFunctionParameter.ParameterValueNumeric))
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterValueExpression")
                                    mvarDataSection = QueryDocument.CreateCDataSection(mvarQueryAxisFunctionParameter.ParameterValueExpression)
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    mvarItemInnerFunctionElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                    mvarDataSection = QueryDocument.CreateCDataSection(mvarQueryAxisFunctionParameter.ParameterMembersExpression)
                                    mvarItemInnerFunctionElement.AppendChild(mvarDataSection)
                                    mvarItemParameterElement.AppendChild(mvarItemInnerFunctionElement)

                                    ' Parameters are appended in collection order, and that order
                                    ' is the only record of their sequence in the saved XML.
                                    mvarItemParametersElement.AppendChild(mvarItemParameterElement)
                                Next

                                mvarInnerFunctionElement.AppendChild(mvarItemParametersElement)
                            End If
                            mvarItemElement.AppendChild(mvarInnerFunctionElement)
                        Next

                        mvarHeirarchyElement.AppendChild(mvarItemElement)

                        ' The finished hierarchy is attached only here, after all of its inner
                        ' functions and parameters have been built.
                        mvarItemRowCPHeirarchies.AppendChild(mvarHeirarchyElement)

                    End If
                Catch ex As Exception
                End Try
            Next

            ' The document is saved once after the whole loop, so the file gets every hierarchy
            ' that was written without error in a single write.
            QueryDocument.Save(ItemFile)
        End If
    End Sub

#End Region

#End Region

End Class
