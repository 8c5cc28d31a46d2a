' Loads a saved MDX query from an "mdxCommand" element into the QueryBase fields: the header from
' the root's attributes, the query text from the CDATA inside "mdxQuery", and parameters with
' their substitution lists or substitution MDX settings from "mdxQueryParameters". The document
' counts as valid only when that walk finishes without an early exit or exception. The property
' overrides write changes back into the same XML: MdxCommand into the kept CDATA node, the server,
' data source, database and cube names into a "name" attribute of their elements when the base
' class has set those elements.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Constants
Imports System.Xml

Public Class QueryTempEditor
    Inherits QueryBase
    Public Sub New(ByRef MySolution As Solution)
        MyBase.New(MySolution)
        ' Set after the base constructor so this type reports itself as a temporary editor.
        mvarObjectType = ObjectTypeEnum.QueryTempEditor
    End Sub
    Protected Overrides Sub InitialiseDocument()
        Try
            ' Cleared first so each early Exit Sub below leaves the document marked invalid.
            mvarIsValidDocument = False
            If mvarItemRoot Is Nothing Then Exit Sub
            If mvarItemRoot.Name <> "mdxCommand" Then
                Exit Sub
            End If
            ' The header is matched by position, so "date", "queryName" and "queryDescription"
            ' must be the first three attributes in that order; with fewer than three the indexer
            ' throws and the Catch marks the document invalid.
            If mvarItemRoot.Attributes(0).Name <> "date" OrElse
               mvarItemRoot.Attributes(1).Name <> "queryName" OrElse
               mvarItemRoot.Attributes(2).Name <> "queryDescription" Then
                Exit Sub
            End If
            ' The creation date is kept as the raw attribute text, not parsed.
            mvarItemCreated = mvarItemRoot.Attributes(0).Value
            mvarItemName = mvarItemRoot.Attributes(1).Value
            mvarItemDescription = mvarItemRoot.Attributes(2).Value
            ' Server, database and cube are not stored in this format, so they are reset to empty
            ' rather than kept from earlier state.
            mvarServerName = ""
            mvarDatabaseName = ""
            mvarCubeName = ""
            Dim mvarQueryParameter As QueryParameter = Nothing
            ' A root with no children keeps the header just read but stays invalid.
            If mvarItemRoot.ChildNodes Is Nothing Then Exit Sub
            If mvarItemRoot.ChildNodes.Count <= 0 Then Exit Sub
            Dim mvarItemElement As XmlElement
            Dim mvarItemElementQueryParameter As XmlElement
            Dim mvarItemAttribute As XmlAttribute
            Dim mvarItemAttributeName As String
            Dim mvarItemElementQueryParameterElement As XmlElement
            Dim mvarItemElementQueryParameterElementName As String
            Dim mvarItemElementQueryParameterElementItem As XmlElement
            Dim mvarParameterSubstitutionItem As QueryParameterSubstitutionItem
            ' The loop variable is typed XmlElement, so each child must be an element; a comment
            ' or text node fails the cast and lands in the Catch. Children with other names are
            ' skipped by the Select.
            For Each mvarItemElement In mvarItemRoot.ChildNodes
                Select Case mvarItemElement.Name
                    ' The element and its first child are kept so the MdxCommand setter can change
                    ' the query in place; that child must be a CDATA section or the cast throws,
                    ' and an empty "mdxQuery" ends loading as invalid.
                    Case "mdxQuery"
                        If mvarItemElement.ChildNodes Is Nothing = False Then
                            If mvarItemElement.ChildNodes.Count > 0 Then
                                mvarItemMdxCommand = mvarItemElement
                                mvarItemMdxCommandCData = CType(mvarItemElement.ChildNodes(0), XmlCDataSection)
                            Else
                                Exit Sub
                            End If
                        End If
                    Case "mdxQueryParameters"
                        If mvarItemElement.ChildNodes IsNot Nothing Then
                            If mvarItemElement.ChildNodes.Count >= 0 Then
                                For Each mvarItemElementQueryParameter In mvarItemElement.ChildNodes
                                    ' Reset for each child so a child not named
                                    ' "mdxQueryParameter" adds nothing at the end of the
                                    ' iteration.
                                    mvarQueryParameter = Nothing
                                    If mvarItemElementQueryParameter.Name = "mdxQueryParameter" Then
                                        mvarQueryParameter = New QueryParameter(Me)
                                        If mvarItemElementQueryParameter.Attributes.Count > 0 Then
                                            ' Attributes are matched by name, in any order;
                                            ' unknown names are ignored and missing ones leave the
                                            ' parameter's defaults.
                                            For Each mvarItemAttribute In mvarItemElementQueryParameter.Attributes
                                                mvarItemAttributeName = mvarItemAttribute.Name
                                                If mvarItemAttributeName = "queryParameterName" Then
                                                    mvarQueryParameter.MdxParameterName = mvarItemAttribute.Value
                                                ElseIf mvarItemAttributeName = "queryParameterDescription" Then
                                                    mvarQueryParameter.MdxParameterDescription = mvarItemAttribute.Value
                                                ElseIf mvarItemAttributeName = "queryParameterDefaultValue" Then
                                                    mvarQueryParameter.MdxParameterDefaultValue = mvarItemAttribute.Value
                                                ElseIf mvarItemAttributeName = "queryParameterMemberPropertyLevelName" Then
                                                    mvarQueryParameter.MdxParameterMemberPropertyLevelName = mvarItemAttribute.Value
                                                ElseIf mvarItemAttributeName = "queryParameterMemberPropertyUniqueName" Then
                                                    mvarQueryParameter.MdxParameterMemberPropertyUniqueName = mvarItemAttribute.Value
                                                ElseIf mvarItemAttributeName = "queryParameterStartingPosition" Then
                                                    ' The position and the three enum values below are
                                                    ' read as numeric text; a value that is not a number
                                                    ' throws and marks the whole document invalid.
                                                    mvarQueryParameter.MdxParameterStartPosition = CInt(mvarItemAttribute.Value)
                                                ElseIf mvarItemAttributeName = "queryParameterType" Then
                                                    mvarQueryParameter.MdxParameterType = CType(mvarItemAttribute.Value, QueryParameterTypeEnumeration)
                                                ElseIf mvarItemAttributeName = "queryParameterItemType" Then
                                                    mvarQueryParameter.MdxParameterItemType = CType(mvarItemAttribute.Value, QueryParameterItemTypeEnumeration)
                                                ElseIf mvarItemAttributeName = "queryParameterItemSubstitutionMode" Then
                                                    mvarQueryParameter.MdxParameterSubstitutionMode = CType(mvarItemAttribute.Value, QueryParameterSubstitutionModeEnumeration)
                                                End If
                                            Next
                                            ' Child elements are read only inside the attribute
                                            ' branch, so a parameter element without attributes is
                                            ' added with no substitution data.
                                            If mvarItemElementQueryParameter.ChildNodes.Count > 0 Then
                                                ' Enumerating an XmlNode walks its child nodes, the
                                                ' same set as ChildNodes.
                                                For Each mvarItemElementQueryParameterElement In mvarItemElementQueryParameter
                                                    mvarItemElementQueryParameterElementName = mvarItemElementQueryParameterElement.Name
                                                    If mvarItemElementQueryParameterElementName = "mdxQueryParameterSubstitutionList" Then
                                                        If mvarItemElementQueryParameterElement.ChildNodes.Count > 0 Then
                                                            For Each mvarItemElementQueryParameterElementItem In mvarItemElementQueryParameterElement.ChildNodes
                                                                If mvarItemElementQueryParameterElementItem.Name = "mdxQueryParameterSubstitutionItem" Then
                                                                    ' An item element with no attributes is skipped
                                                                    ' rather than added empty.
                                                                    If mvarItemElementQueryParameterElementItem.Attributes.Count > 0 Then
                                                                        mvarParameterSubstitutionItem = New QueryParameterSubstitutionItem
                                                                        For Each mvarItemAttribute In mvarItemElementQueryParameterElementItem.Attributes
                                                                            mvarItemAttributeName = mvarItemAttribute.Name
                                                                            If mvarItemAttributeName = "queryParameterItemSubstitutionListItemDisplayName" Then
                                                                                mvarParameterSubstitutionItem.MdxSubstitutionDisplayName = mvarItemAttribute.Value
                                                                            ElseIf mvarItemAttributeName = "queryParameterItemSubstitutionListItemKeyName" Then
                                                                                mvarParameterSubstitutionItem.MdxSubstitutionKeyName = mvarItemAttribute.Value
                                                                            End If
                                                                        Next
                                                                        ' Items are appended in document order to the
                                                                        ' parameter's substitution list.
                                                                        Call mvarQueryParameter.MdxParameterSubstitutionList.Add(mvarParameterSubstitutionItem)
                                                                    End If
                                                                End If
                                                            Next
                                                        End If
                                                    ElseIf mvarItemElementQueryParameterElementName = "mdxQueryParameterSubstitutionMdx" Then
                                                        ' Substitution MDX is read only when the element has
                                                        ' both attributes and child elements.
                                                        If mvarItemElementQueryParameterElement.ChildNodes.Count > 0 AndAlso
                                                           mvarItemElementQueryParameterElement.Attributes.Count > 0 Then
                                                            For Each mvarItemAttribute In mvarItemElementQueryParameterElement.Attributes
                                                                mvarItemAttributeName = mvarItemAttribute.Name
                                                                If mvarItemAttributeName = "queryParameterSubstitutionMdxTargetDatabase" Then
                                                                    mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionDatabaseName = mvarItemAttribute.Value
                                                                ElseIf mvarItemAttributeName = "queryParameterItemSubstitutionListItemDisplayName" Then
                                                                    ' The display and key attributes here are cast to
                                                                    ' the rule enumeration and stored on the rule, not
                                                                    ' on a list item.
                                                                    mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionDisplayName = CType(mvarItemAttribute.Value, QueryParameterSubstitutionMDXRuleEnumeration)
                                                                ElseIf mvarItemAttributeName = "queryParameterItemSubstitutionListItemKeyName" Then
                                                                    mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionRule.MdxSubstitutionKeyName = CType(mvarItemAttribute.Value, QueryParameterSubstitutionMDXRuleEnumeration)
                                                                End If
                                                            Next
                                                            Dim mvarItemElementMDX As XmlElement
                                                            Dim mvarItemElementMDXName As String
                                                            For Each mvarItemElementMDX In mvarItemElementQueryParameterElement.ChildNodes
                                                                mvarItemElementMDXName = mvarItemElementMDX.Name
                                                                If mvarItemElementMDXName = "mdxQueryParameterSubstitutionMdxConnectString" Then
                                                                    ' Both texts are taken from the first child of their
                                                                    ' element, which must be a CDATA section.
                                                                    mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionConnectString = CType(mvarItemElementMDX.ChildNodes(0), XmlCDataSection).Value
                                                                ElseIf mvarItemElementMDXName = "mdxQueryParameterSubstitutionMdxCommand" Then
                                                                    mvarQueryParameter.QueryParameterSubstitutionMDX.MdxSubstitutionMDX = CType(mvarItemElementMDX.ChildNodes(0), XmlCDataSection).Value
                                                                End If
                                                            Next
                                                        End If

                                                    End If
                                                Next
                                            End If
                                        End If
                                    End If
                                    ' Added to the base QueryParameters collection; parameters
                                    ' added before a later exception stay there even though the
                                    ' document ends up invalid.
                                    If mvarQueryParameter Is Nothing = False Then Call QueryParameters.Add(mvarQueryParameter)
                                Next
                            End If
                        End If
                End Select
            Next
            ' Reached only when every child was processed without an early exit.
            mvarIsValidDocument = True
        Catch ex As Exception
            ' Any failure while reading marks the document invalid; fields already assigned keep
            ' their values.
            mvarIsValidDocument = False
        End Try
    End Sub
    Public Overrides Property MdxCommand As String
        Get
            ' Reads the CDATA node kept by the loader, so it needs an "mdxQuery" section to have
            ' been found.
            Dim mvarValue As String = mvarItemMdxCommandCData.Value
            Return mvarValue
        End Get
        Set(ByVal value As String)
            ' The value goes through the base property first and is then read back, so the XML
            ' holds exactly what the base class stores.
            MyBase.MdxCommand = value
            mvarItemMdxCommandCData.Value = MyBase.MdxCommand
        End Set
    End Property

    Public Overrides Property ServerName As String
        Get
            Return mvarServerName
        End Get
        Set(value As String)
            mvarServerName = value
            ' The field is updated before the XML write, so the in-memory name changes even when
            ' the element is absent or setting the attribute fails silently.
            Try
                If mvarItemServer IsNot Nothing Then mvarItemServer.SetAttribute("name", mvarServerName)
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides Property DataSourceInfo As String
        Get
            Return mvarDataSourceInfo
        End Get
        Set(value As String)
            mvarDataSourceInfo = value
            Try
                If mvarItemDataSourceInfo IsNot Nothing Then mvarItemDataSourceInfo.SetAttribute("name", mvarDataSourceInfo)
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Overrides Property DatabaseName As String
        Get
            Return mvarDatabaseName
        End Get
        Set(value As String)
            mvarDatabaseName = value
            Try
                If mvarItemDatabase IsNot Nothing Then mvarItemDatabase.SetAttribute("name", mvarDatabaseName)
            Catch ex As Exception
            End Try
        End Set
    End Property


    Public Overrides Property CubeName As String
        Get
            Return mvarCubeName
        End Get
        Set(value As String)
            mvarCubeName = value
            Try
                If mvarItemCube IsNot Nothing Then mvarItemCube.SetAttribute("name", mvarCubeName)
            Catch ex As Exception
            End Try
        End Set
    End Property
End Class
