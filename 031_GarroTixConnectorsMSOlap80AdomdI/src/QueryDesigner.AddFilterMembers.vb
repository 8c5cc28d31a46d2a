' Rewrites the filter axis of the designer's XML query document from a list of parser objects and
' saves the result to ItemFile. The method finds or builds the QueryFilterAxis element held in
' mvarItemFilterAxis, with its QueryAxisMembers and QueryAxisFunctions groups. It empties the
' members group, saves once, and refills mvarFilterParserObjects with clones of the input. Each
' stored clone then becomes one QueryAxisMember element: common attributes first, then data chosen
' by the exact runtime type of its ServerObject, where CPLevel and CPMember objects also get their
' inner functions and parent chains. Each element passes through PrepareTimeMembers before a
' second save, and QueryDocument must be set, since every node is created from it.
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization

    ' Adds members on filter axis
    Public Sub AddFilterMembers(ByRef MyParserObjects As ParserObjects)

        ' Rebuilds the filter axis members from MyParserObjects. The members group is emptied
        ' and saved, then each cloned object is written with its server-specific data and the
        ' file is saved again. The argument is only read, never reassigned. Without a document
        ' nothing is touched: neither the file nor the in-memory filter list is cleared.
        If Me.QueryDocument Is Nothing Then
            ' Every element below is created by QueryDocument, and XmlNode.AppendChild rejects a
            ' node made by a different XmlDocument. So mvarItemFilterAxis and all the new nodes
            ' must belong to this one document for the appends to succeed.
            Exit Sub
        End If

        'Adding items to ItemFile
        Dim ChildNode As System.Xml.XmlElement
        ' ChildNode is reused for two jobs. First it is the loop variable that scans the existing
        ' axis children by name. Later it holds the QueryAxisMember element being built for each
        ' stored object.
        Dim ParentNodeMem As System.Xml.XmlElement
        Dim ParentNodeFun As System.Xml.XmlElement
        ' Both groups start as Nothing so the tests after the scan can tell a found group from a
        ' missing one. They stay Nothing when the existing axis has no children or is named
        ' something other than QueryFilterAxis. In both cases fresh groups are appended to
        ' whatever element mvarItemFilterAxis holds.
        ParentNodeMem = Nothing
        ParentNodeFun = Nothing

        ' A new axis element gets both groups at once, so the checks below find them and add
        ' nothing.
        If Me.mvarItemFilterAxis Is Nothing Then
            ' The members group is appended before the functions group, so a later scan of this
            ' axis meets QueryAxisMembers first.
            Me.mvarItemFilterAxis = Me.QueryDocument.CreateElement("QueryFilterAxis")
            ParentNodeMem = Me.QueryDocument.CreateElement("QueryAxisMembers")
            ParentNodeFun = Me.QueryDocument.CreateElement("QueryAxisFunctions")
            Me.mvarItemFilterAxis.AppendChild(ParentNodeMem)
            Me.mvarItemFilterAxis.AppendChild(ParentNodeFun)
        ElseIf Me.mvarItemFilterAxis.Name.Equals("QueryFilterAxis") AndAlso _
            (Not (Me.mvarItemFilterAxis.ChildNodes Is Nothing) AndAlso _
            Me.mvarItemFilterAxis.ChildNodes.Count > 0) Then

            ' An existing axis element is reused, and its groups are picked up by name.
            For Each ChildNode In Me.mvarItemFilterAxis.ChildNodes
                ' When two children share a group name, the later one wins, because each match
                ' overwrites the variable. The earlier group stays in the axis, is not cleared and
                ' receives no new members.
                Select Case ChildNode.Name
                    Case "QueryAxisMembers"
                        ' A group found here is reused in place. Its position among the axis
                        ' children does not change, and only its content is replaced below.
                        ParentNodeMem = ChildNode
                    Case "QueryAxisFunctions"
                        ' The functions group is kept only so that it is not created a second
                        ' time. Nothing in this method reads or writes its children.
                        ParentNodeFun = ChildNode
                    Case Else
                        ' Scanning stops at the first child with any other name. A group
                        ' placed after such a child is not found, and a new group of the same
                        ' name is appended below.
                        Exit For
                End Select
            Next
        End If

        ' Created only when the existing axis lacked it, since a freshly built axis already
        ' has one.
        If ParentNodeMem Is Nothing Then
            ' Existing item not found
            ParentNodeMem = Me.QueryDocument.CreateElement("QueryAxisMembers")
            ' A group created here is appended after every existing child of the axis, so on an
            ' existing axis it can follow the functions group.
            Me.mvarItemFilterAxis.AppendChild(ParentNodeMem)
        Else
            ' RemoveAll drops every child and attribute of the members group, so each call
            ' replaces the stored selection rather than adding to it. The functions group is
            ' not emptied.
            If Not (ParentNodeMem.ChildNodes Is Nothing) AndAlso ParentNodeMem.ChildNodes.Count > 0 Then
                ' The test looks only at child nodes, and attributes are not among them. A members
                ' group that has attributes but no children skips RemoveAll and keeps its
                ' attributes.
                ParentNodeMem.RemoveAll()
            End If
        End If

        ' The functions group is created when missing but is neither cleared nor filled here.
        If ParentNodeFun Is Nothing Then
            ' Existing item not found
            ParentNodeFun = Me.QueryDocument.CreateElement("QueryAxisFunctions")
            ' Appended last, after any members group created above.
            Me.mvarItemFilterAxis.AppendChild(ParentNodeFun)
        End If
        ' Persists the emptied members group. With an empty selection the method returns
        ' below, so this is the only save and the file then holds no filter members.
        Me.QueryDocument.Save(Me.ItemFile)

        '   Filling mvarFilterParserObjects
        If Not (Me.mvarFilterParserObjects Is Nothing) Then
            ' Cleared before the empty-selection exit, so the in-memory list matches the
            ' emptied file.
            Me.mvarFilterParserObjects.Clear()
        End If

        ' An empty selection is a valid call: it clears the stored filter members and returns.
        If MyParserObjects Is Nothing Then
            '   No new member was selected
            Exit Sub
        ElseIf MyParserObjects.Count <= 0 Then
            '   No new member was selected
            Exit Sub
        End If

        ' PO serves both loops. In the first it walks the caller's objects, in the second the
        ' stored clones, so every value written to the file is read from a clone.
        Dim PO As ParserObject
        Dim POClone As ParserObject
        ' Objects are taken in the enumeration order of MyParserObjects, and that order carries
        ' through to the QueryAxisMember elements written below.
        For Each PO In MyParserObjects
            ' Entries whose Clone returns Nothing are dropped, so the written list can be
            ' shorter than the input.
            POClone = PO.Clone
            If Not (POClone Is Nothing) Then
                ' The list was cleared above, so after this loop it holds only the clones from
                ' this call, in input order. The writing loop below reads only this list and never
                ' goes back to MyParserObjects.
                Me.mvarFilterParserObjects.Add(POClone)
            End If
        Next

        ' Can still be empty when every Clone returned Nothing. The file then keeps the empty
        ' group saved above, and the second save is skipped.
        If Me.mvarFilterParserObjects Is Nothing Then
            Exit Sub
        ElseIf Me.mvarFilterParserObjects.Count <= 0 Then
            Exit Sub
        End If

        ' One QueryAxisMember per stored object, written in list order.
        For Each PO In Me.mvarFilterParserObjects
            '   Each Query Member Object will have definition part in ItemFile. 
            '   Kind of DS.
            '   Refering to ParserObjects collection, Type property.
            ChildNode = Me.QueryDocument.CreateElement("QueryAxisMember")
            ' The type attribute is the enum name from ToString.
            ChildNode.SetAttribute("type", PO.ObjectType.ToString)
            ' SetAttribute replaces an attribute that already has the same name. The type-specific
            ' branches below rely on this when they rewrite UniqueName on the same element.
            ChildNode.SetAttribute("DimensionUniqueName", PO.DimensionUniqueName)
            ' The attribute name keeps the spelling "HeirarchyUniqueName", and anything
            ' reading it must use the same spelling.
            ChildNode.SetAttribute("HeirarchyUniqueName", PO.HierarchyUniqueName)
            ' These PO-level attributes are written for every stored object, whatever the type of
            ' its ServerObject, so every QueryAxisMember carries them.
            ChildNode.SetAttribute("LevelUniqueName", PO.LevelUniqueName)
            ' LevelDepth is converted with its own ToString, not with XmlConvert like the two
            ' booleans below.
            ChildNode.SetAttribute("LevelDepth", PO.LevelDepth.ToString)
            ' This UniqueName is a default that later branches may overwrite. A CPLevel with an
            ' inner function writes the level's name, and a CPMember with one writes its own
            ' UniqueName. A CPMember without one writes a value chosen by its option, and every
            ' other object writes PO.UniqueName again.
            ChildNode.SetAttribute("UniqueName", PO.UniqueName)
            ' XmlConvert writes the booleans as lowercase "true" and "false".
            ChildNode.SetAttribute("IsIncluded", Xml.XmlConvert.ToString(PO.IsIncluded))
            ' The value is read from the property Isvisible but stored under the attribute name
            ' IsVisible. A reader has to use the attribute's spelling, not the property's.
            ChildNode.SetAttribute("IsVisible", Xml.XmlConvert.ToString(PO.Isvisible))
            '	Add the Child Node into ParentNode 
            ParentNodeMem.AppendChild(ChildNode)

            ' Exact type test: GetType() Is matches only LocalCalculatedMember itself, not a
            ' class derived from it. The checks below work the same way. This needs a
            ' non-Nothing ServerObject, because GetType() is called before any of the null
            ' tests further down.
            If PO.ServerObject.GetType() Is GetType(Server.LocalCalculatedMember) Then
                ' Apart from the Try blocks around inner functions, an exception anywhere in this
                ' loop leaves the method before the final save. The file then still holds the
                ' emptied group from the first save. The in-memory document keeps the elements
                ' appended so far, and mvarFilterParserObjects keeps all the clones. The next call
                ' clears the members group again.
                ChildNode.SetAttribute("MdxExpression", CType(PO.ServerObject, Server.LocalCalculatedMember).Expression)
                ' ParentMember must be set for local calculated members. Only its unique name
                ' is stored.
                ChildNode.SetAttribute("ParentMember", CType(PO.ServerObject, Server.LocalCalculatedMember).ParentMember.UniqueName)
                ' Expression, the parent's unique name and Name all come from the server object
                ' rather than from PO, so they are written only for this type.
                ChildNode.SetAttribute("Name", CType(PO.ServerObject, Server.LocalCalculatedMember).Name)
            End If

            ' A LocalCalculatedSet gets only MdxExpression, the same attribute name used for
            ' calculated members and named sets.
            If PO.ServerObject.GetType() Is GetType(Server.LocalCalculatedSet) Then
                ' Expression here is a different property from NamedSet's SetExpression, though
                ' both end up in MdxExpression.
                ChildNode.SetAttribute("MdxExpression", CType(PO.ServerObject, Server.LocalCalculatedSet).Expression)
            End If

            ' For a NamedSet, MdxExpression holds SetExpression and Dimensions holds
            ' SetDimensions. No parent or name attribute is written for it.
            If PO.ServerObject.GetType() Is GetType(Server.NamedSet) Then
                ChildNode.SetAttribute("MdxExpression", CType(PO.ServerObject, Server.NamedSet).SetExpression)
                ChildNode.SetAttribute("Dimensions", CType(PO.ServerObject, Server.NamedSet).SetDimensions)
            End If

            ' Every CPMember gets DefinitionString. The moving-average attributes follow only
            ' for TIME_MOVING_AVG.
            If PO.ServerObject.GetType() Is GetType(Server.CPMember) Then
                ' DefinitionString is written for every CPMember before the branch that chooses
                ' the rest of its data, whatever its option and whether or not it has an inner
                ' function.
                ChildNode.SetAttribute("DefinitionString", CType(PO.ServerObject, Server.CPMember).DefinitionString)
            End If

            ' A second test of the same type guards the option check, so only CPMember objects are
            ' cast here.
            If PO.ServerObject.GetType() Is GetType(Server.CPMember) Then
                ' These values sit as attributes on the member element itself. Parent chain
                ' entries with the same option store them as child elements instead.
                If CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.TIME_MOVING_AVG Then
                    ' Here MojPomak and MojFormat are passed straight to SetAttribute, while the
                    ' parent chain writers call ToString on the same values before storing them.
                    ChildNode.SetAttribute("MojPomak", CType(PO.ServerObject, Server.CPMember).MojPomak)
                    ChildNode.SetAttribute("MojFormat", CType(PO.ServerObject, Server.CPMember).MojFormat)

                End If

            End If

            ' Three mutually exclusive paths: a CPLevel with an inner function, a CPMember
            ' with an inner function, and everything else. A CPMember with an inner function
            ' never reaches the TUPLE, CROSSJOIN and similar attribute writers in the last
            ' path.
            If Not (PO.ServerObject Is Nothing) AndAlso _
                (PO.ServerObject.GetType() Is GetType(Server.CPLevel)) AndAlso _
                (Not CType(PO.ServerObject, Server.CPLevel).CPInnerFunction Is Nothing) Then

                ' SetAttribute replaces the value written above. On this path UniqueName holds
                ' the level's unique name, not PO.UniqueName.
                ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPLevel).Level.UniqueName)

                ' This variable is used only for the parent walk. The code after the walk casts
                ' PO.ServerObject again instead of using it.
                Dim CPLevel As Server.CPLevel = CType(PO.ServerObject, Server.CPLevel)
                ' Attached to the member element at the end of this branch even when no
                ' function is written into it.
                Dim GrandParentInnerFuncs As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunctions")
                ' CPLTemp moves up the parent links and CPLevels collects the levels it visits.
                ' CPLevels is created only when the level has a parent, and nothing outside this
                ' If reads it.
                Dim CPLTemp As Server.CPLevel
                Dim CPLevels As Server.CPLevels
                ' Level ancestors are gathered nearest-first and written outermost-first.
                ' Unlike the member chain, no synthetic entry is added.
                If (Not CType(PO.ServerObject, Server.CPLevel).ParentCPLevel Is Nothing) Then

                    ' The walk starts at the direct parent, so the selected level itself is never
                    ' in CPLevels. Its own function is written separately, after the ancestors.
                    CPLTemp = CPLevel.ParentCPLevel
                    ' A fresh collection is built for each selected level, so the ancestors of one
                    ' level never appear in another level's InnerFunctions.
                    CPLevels = New Server.CPLevels
                    ' The walk ends at the first level without a parent. Each level on the way
                    ' is added once, starting with the direct parent.
                    Do Until CPLTemp Is Nothing
                        ' For a level L with parent A and grandparent B, the list fills as A, then
                        ' B. The loop stops when B turns out to have no parent.
                        CPLevels.Add(CPLTemp, True)
                        If Not (CPLTemp.ParentCPLevel Is Nothing) Then
                            ' The loop ends only when it reaches a level without a parent, so the
                            ' ParentCPLevel links must end for the walk to finish.
                            CPLTemp = CPLTemp.ParentCPLevel
                        Else
                            CPLTemp = Nothing
                        End If
                    Loop

                    ' The direct parent is always added on the first pass, so the count is at
                    ' least one whenever this block runs.
                    If (CPLevels.Count > 0) Then
                        ' Counts down so the outermost level's function is written first and
                        ' the nearest parent's last.
                        For idx As Integer = CPLevels.Count - 1 To 0 Step -1
                            ' A failure while writing one ancestor skips only that ancestor.
                            ' Its half-built node is not yet attached, so nothing partial
                            ' reaches the file.
                            Try
                                ' Ancestor levels without an inner function contribute nothing
                                ' to InnerFunctions.
                                If CPLevels(idx).CPInnerFunction Is Nothing Then
                                    ' Continue For inside the Try moves on to the next ancestor.
                                    ' No empty InnerFunction element is made for a level without a
                                    ' function.
                                    Continue For
                                End If

                                ' Each InnerFunction holds, in this order: FunctionIsLocal,
                                ' FunctionItemName, FunctionName, FunctionStandardOrder,
                                ' FunctionExpression, FunctionWithExpression and
                                ' FunctionHelperExpression. QueryAxisFunctionParameters follows
                                ' when the function has parameters. The level, member and
                                ' chain-entry blocks all use this layout.
                                Dim InnerFunctionNode As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunction")
                                Dim GrandParentElement As System.Xml.XmlElement
                                ' GrandParentElement and GrandParentCDataSection are reused for
                                ' each field. Each new element is attached to InnerFunctionNode
                                ' before the variable is overwritten, so no field is lost.
                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionIsLocal")
                                Dim GrandParentCDataSection As System.Xml.XmlCDataSection
                                ' Non-string values go through XmlConvert, which writes
                                ' culture-independent text, with booleans as "true"/"false".
                                ' String values go into CDATA unchanged. Every copy of this
                                ' block in the method writes the same element names in the
                                ' same order, which keeps the stored function format
                                ' consistent.
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPLevels(idx).CPInnerFunction.FunctionIsLocal))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionItemName")
                                ' String fields go into CDATA as they are, so text containing
                                ' markup characters is stored without entity escaping.
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPLevels(idx).CPInnerFunction.FunctionItemName)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionName")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPLevels(idx).CPInnerFunction.FunctionName)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionStandardOrder")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPLevels(idx).CPInnerFunction.FunctionStandardOrder))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPLevels(idx).CPInnerFunction.FunctionExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionWithExpression")
                                ' The element is named FunctionWithExpression, but its value comes
                                ' from the WithExpression property, so a reader has to map that
                                ' name back to WithExpression.
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPLevels(idx).CPInnerFunction.WithExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("FunctionHelperExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPLevels(idx).CPInnerFunction.FunctionHelperExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                InnerFunctionNode.AppendChild(GrandParentElement)

                                ' A function with no parameters, or with a Nothing collection,
                                ' gets no QueryAxisFunctionParameters element at all rather than
                                ' an empty one.
                                If Not (CPLevels(idx).CPInnerFunction.FunctionParameters Is Nothing) AndAlso _
                                    CPLevels(idx).CPInnerFunction.FunctionParameters.Count > 0 Then
                                    Dim GrandGrandParentElement As System.Xml.XmlElement
                                    GrandGrandParentElement = Me.QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                    Dim GPar As System.Xml.XmlElement
                                    ' One QueryAxisFunctionParameter per parameter, in
                                    ' collection order. Every child element is always written,
                                    ' numeric or not.
                                    For Each InnerFunctionParameter As Server.CPInnerFunctionParameter In CPLevels(idx).CPInnerFunction.FunctionParameters
                                        ' Each parameter element holds seven children in fixed
                                        ' order: ParameterExpressionConnector,
                                        ' ParameterExpression, ParameterIsNumeric,
                                        ' ParameterOperator, ParameterValueNumeric,
                                        ' ParameterValueExpression and ParameterMembersExpression.
                                        ' The connector, IsNumeric, operator and numeric value go
                                        ' through XmlConvert, and the other three are stored as
                                        ' given.
                                        GPar = Me.QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpressionConnector")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterExpressionConnector))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterIsNumeric")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterIsNumeric))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterOperator")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterOperator))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueNumeric")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterValueNumeric))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterValueExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("ParameterMembersExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterMembersExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        GPar.AppendChild(GrandParentElement)

                                        ' Parameters are appended one by one, so their stored
                                        ' order is the enumeration order of FunctionParameters.
                                        GrandGrandParentElement.AppendChild(GPar)
                                    Next

                                    ' The parameters container is the last child of InnerFunction,
                                    ' after FunctionHelperExpression.
                                    InnerFunctionNode.AppendChild(GrandGrandParentElement)
                                End If
                                GrandParentInnerFuncs.AppendChild(InnerFunctionNode)
                            Catch ex As Exception
                            End Try
                        Next
                    End If

                End If
                ' The level's own function is written last, after its ancestors'. If this part
                ' throws, InnerFunctions keeps only the ancestor entries and is still
                ' attached.
                Try
                    ' This branch was entered only because the level's function is set, so this
                    ' test always passes here.
                    If (Not CType(PO.ServerObject, Server.CPLevel).CPInnerFunction Is Nothing) Then
                        ' The level's own function is written with the same InnerFunction layout
                        ' as its ancestors' entries.
                        Dim InnerFunctionNode As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunction")
                        Dim GrandParentElement As System.Xml.XmlElement
                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionIsLocal")
                        Dim GrandParentCDataSection As System.Xml.XmlCDataSection
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionIsLocal))
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionItemName")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionItemName)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionName")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionName)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionStandardOrder")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionStandardOrder))
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionWithExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.WithExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionHelperExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionHelperExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        ' The same rule as for ancestors applies: with no parameters, no container
                        ' element is written.
                        If Not (CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionParameters Is Nothing) AndAlso _
                            CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionParameters.Count > 0 Then
                            Dim GrandGrandParentElement As System.Xml.XmlElement
                            GrandGrandParentElement = Me.QueryDocument.CreateElement("QueryAxisFunctionParameters")
                            Dim GPar As System.Xml.XmlElement
                            For Each InnerFunctionParameter As Server.CPInnerFunctionParameter In CType(PO.ServerObject, Server.CPLevel).CPInnerFunction.FunctionParameters
                                GPar = Me.QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpressionConnector")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterExpressionConnector))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterIsNumeric")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterIsNumeric))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterOperator")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterOperator))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueNumeric")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterValueNumeric))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterValueExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterMembersExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterMembersExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandGrandParentElement.AppendChild(GPar)
                            Next

                            InnerFunctionNode.AppendChild(GrandGrandParentElement)
                        End If
                        ' Example: a level L whose parent A and grandparent B each have a
                        ' function. InnerFunctions ends up holding B's entry, then A's, then L's
                        ' own.
                        GrandParentInnerFuncs.AppendChild(InnerFunctionNode)
                    End If
                Catch ex As Exception
                End Try
                ' In this branch the level's QueryAxisMember gets no DescendantLevel and no
                ' parent-chain element. InnerFunctions is the one child this branch adds.
                ChildNode.AppendChild(GrandParentInnerFuncs)

            ElseIf Not PO.ServerObject Is Nothing AndAlso PO.ServerObject.GetType() Is GetType(Server.CPMember) _
                    AndAlso Not CType(PO.ServerObject, Server.CPMember).CPInnerFunction Is Nothing Then

                ' Overwrites the UniqueName set earlier with the CPMember's own unique name.
                ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).UniqueName)
                ' Direction stores the enum member's name from ToString, so renaming a
                ' CPOption value changes what is stored.
                ChildNode.SetAttribute("Direction", CType(PO.ServerObject, Server.CPMember).CPMemberOption.ToString)

                ' ParentElement is reused, first for the optional DescendantLevel element and then
                ' for the parent-chain container.
                Dim ParentElement As System.Xml.XmlElement
                ' Written only when the member has a descendant level. Otherwise there is no
                ' element.
                If Not CType(PO.ServerObject, Server.CPMember).DescendantLevel Is Nothing Then
                    ' In this branch the children of the member element come in the order
                    ' DescendantLevel, parent chain, InnerFunctions. The first two appear only
                    ' when present, and InnerFunctions is always added.
                    ParentElement = Me.QueryDocument.CreateElement("DescendantLevel")
                    ParentElement.SetAttribute("name", CType(PO.ServerObject, Server.CPMember).DescendantLevel.UniqueName)
                    ChildNode.AppendChild(ParentElement)
                End If

                ' CPMember is the selected member. It is used both for the parent walk and for the
                ' final function block.
                Dim CPMember As Server.CPMember = CType(PO.ServerObject, Server.CPMember)
                ' InnerFunctions is created for every member in this branch, so the member element
                ' gets this child even when the function block below throws.
                Dim GrandParentInnerFuncs As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunctions")
                Dim CPMTemp As Server.CPMember
                Dim CPMembers As Server.CPMembers
                ' Nothing here is the enum's zero value, not a missing value. It keeps that
                ' value whenever the parent chain has a single entry.
                Dim PrevCPMTempCPMemberOption As AdomdInterop.Server.CPMember.CPOption = Nothing
                ' Chain elements are written only when the member has a parent. Otherwise the
                ' member element gets no CP_PARENT_MEMBERS child.
                If Not (CType(PO.ServerObject, Server.CPMember).ParentCPMember Is Nothing) Then

                    ' Collects the chain nearest-first. Take selected member M with direct
                    ' parent P1 and top parent P2. The list becomes P1, P2, then the synthetic
                    ' current member when P2's option is not CURRENT_MEMBER.
                    CPMTemp = CPMember.ParentCPMember
                    ' CPMembers is built fresh for each member and exists only in this branch. It
                    ' holds the chain nearest-first.
                    CPMembers = New Server.CPMembers
                    Do Until CPMTemp Is Nothing
                        ' Each ancestor enters the list once, starting with the direct parent. The
                        ' selected member itself is never in the list.
                        CPMembers.Add(CPMTemp, True)
                        If Not (CPMTemp.ParentCPMember Is Nothing) Then
                            CPMTemp = CPMTemp.ParentCPMember
                            ' Example: parent P1 with option Ancestor, whose own parent P2 has
                            ' CURRENT_MEMBER. Stepping up from P1 sets this variable to
                            ' CURRENT_MEMBER, so no synthetic entry is added. The file then lists
                            ' P2 with MUN and MC, then P1 with MUN, MC and any base member
                            ' details.
                            PrevCPMTempCPMemberOption = CPMTemp.CPMemberOption
                        Else
                            CPMTemp = Nothing
                            ' Reached once, when the walk reaches the topmost ancestor.
                            ' PrevCPMTempCPMemberOption is read after each step up, so at that
                            ' point it holds the topmost entry's option. If that option is not
                            ' CURRENT_MEMBER, a synthetic CURRENT_MEMBER entry is added at the
                            ' end of the list. The reversed write below then puts it first.
                            ' When the chain has only one parent, the variable is never
                            ' assigned and keeps the enum's default value. The test then
                            ' compares that default, not the parent's own option.
                            If (Not CPMember.ParentCPMember Is Nothing) AndAlso PrevCPMTempCPMemberOption <> AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER Then
                                ' The synthetic entry is built from the selected member's
                                ' Parent, not from any chain entry. It exists only in this
                                ' list and is only written to the file.
                                Dim CurrentCPMember As Server.CPMember = New Server.CPMember(CPMember.Parent, True, True)
                                ' The synthetic entry gets CURRENT_MEMBER after it is constructed.
                                ' The writer below stores its MUN and MC from this new object's
                                ' UniqueName and Caption.
                                CurrentCPMember.CPMemberOption = AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER
                                CPMembers.Add(CurrentCPMember, True)
                            End If
                        End If
                    Loop

                    ' At least the direct parent was added, so this count is always positive here.
                    If (CPMembers.Count > 0) Then
                        ' One container per member holds one CP_PARENT_MEMBER element per chain
                        ' entry, the synthetic one included.
                        ParentElement = Me.QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                        ' Counts down so the file lists the chain outermost-first. For the
                        ' list P1, P2, synthetic, the elements come out as synthetic, P2, P1.
                        ' A reader rebuilding the chain meets them in that order.
                        For idx As Integer = CPMembers.Count - 1 To 0 Step -1
                            Dim GrParent As System.Xml.XmlElement = Me.QueryDocument.CreateElement(CP_PARENT_MEMBER)
                            ' Chain entries store Direction with ToString, as this branch does for
                            ' the member itself. The branch for members without an inner function
                            ' uses DeclaredName for the member's own Direction instead.
                            GrParent.SetAttribute("Direction", CPMembers(idx).CPMemberOption.ToString)

                            Dim PstructElement As System.Xml.XmlElement
                            ' Each direction stores its own set of child elements. An option
                            ' not listed here gets only the Direction attribute.
                            Select Case CPMembers(idx).CPMemberOption
                                ' A CURRENT_MEMBER entry, real or synthetic, stores its unique
                                ' name as MUN and its caption as MC, each in a name attribute.
                                Case AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER
                                    PstructElement = Me.QueryDocument.CreateElement("MUN")
                                    PstructElement.SetAttribute("name", CPMembers(idx).UniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MC")
                                    PstructElement.SetAttribute("name", CPMembers(idx).Caption)
                                    GrParent.AppendChild(PstructElement)

                                ' Ancestor entries start with the same MUN and MC pair as
                                ' CURRENT_MEMBER entries.
                                Case AdomdInterop.Server.CPMember.CPOption.Ancestor
                                    PstructElement = Me.QueryDocument.CreateElement("MUN")
                                    PstructElement.SetAttribute("name", CPMembers(idx).UniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MC")
                                    PstructElement.SetAttribute("name", CPMembers(idx).Caption)
                                    GrParent.AppendChild(PstructElement)
                                    ' Base member details are optional for Ancestor entries
                                    ' and are left out when Nothing. An empty string is still
                                    ' written.
                                    If Not (CPMembers(idx).MathBaseMemberUniqueName Is Nothing) Then
                                        ' The element names match the member-level attribute names
                                        ' MathBaseMemberUniqueName and MathBaseMemberCaption, but
                                        ' here the value sits in a name attribute.
                                        PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberUniqueName)
                                        GrParent.AppendChild(PstructElement)
                                    End If
                                    If Not (CPMembers(idx).MathBaseMemberCaption Is Nothing) Then
                                        PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberCaption")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberCaption)
                                        GrParent.AppendChild(PstructElement)
                                    End If

                                ' DESCENDANTS entries need a DescendantLevel with a Heirarchy.
                                ' This chain writer has no Try, so an exception here leaves
                                ' the method with the file as saved after clearing.
                                Case CPMember.CPOption.DESCENDANTS
                                    ' A DESCENDANTS entry stores four elements: the level's unique
                                    ' name, its hierarchy's unique name, its caption and the
                                    ' entry's WithMemberExpression.
                                    PstructElement = Me.QueryDocument.CreateElement("LEVEL_UN")
                                    PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.UniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("HIERARCHY_UN")
                                    ' Here HIERARCHY_UN comes from the descendant level's
                                    ' Heirarchy, whereas MATHFUNCTION entries take it from the
                                    ' entry's own Heirarchy.
                                    PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.Heirarchy.UniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("LEVEL_CAPTION")
                                    PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.Caption)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("LEVEL_WITHEXPRESSION")
                                    ' The level's WITH expression is taken from the entry's
                                    ' WithMemberExpression, not from the level.
                                    PstructElement.SetAttribute("name", CPMembers(idx).WithMemberExpression)
                                    GrParent.AppendChild(PstructElement)

                                ' MOVING_AVGCHILDREN is stored in the same form as
                                ' MATHFUNCTION. SET_UN holds TupleMembersUN.
                                Case AdomdInterop.Server.CPMember.CPOption.MATHFUNCTION, AdomdInterop.Server.CPMember.CPOption.MOVING_AVGCHILDREN
                                    ' MATHFUNCTION and MOVING_AVGCHILDREN entries store seven
                                    ' elements: SET_UN, HIERARCHY_UN, SET_CAPTION,
                                    ' SET_WITHEXPRESSION, SET_WITHEXPRESSION_STRINGS,
                                    ' SET_HIERARCHIES and SET_DIMENSIONS.
                                    PstructElement = Me.QueryDocument.CreateElement("SET_UN")
                                    ' SET_UN takes TupleMembersUN, the same value that a TUPLE
                                    ' member stores as TUPLE_UN.
                                    PstructElement.SetAttribute("name", CPMembers(idx).TupleMembersUN)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("HIERARCHY_UN")
                                    ' Uses the entry's own Heirarchy, which has to be set for
                                    ' these two options.
                                    PstructElement.SetAttribute("name", CPMembers(idx).Heirarchy.UniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("SET_CAPTION")
                                    PstructElement.SetAttribute("name", CPMembers(idx).TupleCaption)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("SET_WITHEXPRESSION")
                                    ' SET_WITHEXPRESSION takes the entry's WithMemberExpression. A
                                    ' MATHFUNCTION member without an inner function stores
                                    ' TupleWithMemberExpression under the same name as an
                                    ' attribute.
                                    PstructElement.SetAttribute("name", CPMembers(idx).WithMemberExpression)
                                    GrParent.AppendChild(PstructElement)

                                    PstructElement = Me.QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS")
                                    PstructElement.SetAttribute("name", CPMembers(idx).TupleWithExpressionPack)
                                    GrParent.AppendChild(PstructElement)

                                    PstructElement = Me.QueryDocument.CreateElement("SET_HIERARCHIES")
                                    PstructElement.SetAttribute("name", CPMembers(idx).TupleHierarchiesUN)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("SET_DIMENSIONS")
                                    PstructElement.SetAttribute("name", CPMembers(idx).TupleDimensionsUN)
                                    GrParent.AppendChild(PstructElement)

                                ' Unlike the Ancestor case, every operand value is written
                                ' here without a Nothing test.
                                Case AdomdInterop.Server.CPMember.CPOption.CROSSJOIN
                                    ' A CROSSJOIN entry stores ten elements: the base member's
                                    ' caption, unique name and WITH expression, then the added
                                    ' member's three, then MathOperationType,
                                    ' MathFormatStringByUser, MathCaptionByUser and
                                    ' MathSolveOrder.
                                    PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberCaption")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberCaption)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberUniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberWithExpression")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberWithExpression)
                                    GrParent.AppendChild(PstructElement)

                                    PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberCaption")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberCaption)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberUniqueName")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberUniqueName)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberWithExpression")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberWithExpression)
                                    GrParent.AppendChild(PstructElement)

                                    PstructElement = Me.QueryDocument.CreateElement("MathOperationType")
                                    ' MathOperationType, and MathSolveOrder below, are passed to
                                    ' SetAttribute without ToString, unlike Lag and the MojPomak
                                    ' values.
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathOperationType)
                                    GrParent.AppendChild(PstructElement)

                                    PstructElement = Me.QueryDocument.CreateElement("MathFormatStringByUser")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathFormatStringByUser)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathCaptionByUser")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathCaptionByUser)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MathSolveOrder")
                                    PstructElement.SetAttribute("name", CPMembers(idx).MathSolveOrder)
                                    GrParent.AppendChild(PstructElement)

                                Case CPMember.CPOption.FIRST_CHILD_TIME
                                    ' FIRST_CHILD_TIME stores only the descendant level's unique
                                    ' name, in an element shaped like the member-level
                                    ' DescendantLevel element.
                                    PstructElement = Me.QueryDocument.CreateElement("DescendantLevel")
                                    PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.UniqueName)
                                    GrParent.AppendChild(PstructElement)

                                Case AdomdInterop.Server.CPMember.CPOption.LAG_MEMBER
                                    PstructElement = Me.QueryDocument.CreateElement("Lag")
                                    ' LAG_MEMBER stores Lag, converted with ToString, in a Lag
                                    ' element.
                                    PstructElement.SetAttribute("name", CPMembers(idx).Lag.ToString)
                                    GrParent.AppendChild(PstructElement)

                                ' The value goes into an attribute named after the element
                                ' itself, not into a "name" attribute like the other entries.
                                Case CPMember.CPOption.TIME_MOVING_AVG
                                    PstructElement = Me.QueryDocument.CreateElement("MojPomak")
                                    PstructElement.SetAttribute("MojPomak", CPMembers(idx).MojPomak.ToString)
                                    GrParent.AppendChild(PstructElement)
                                    PstructElement = Me.QueryDocument.CreateElement("MojFormat")
                                    PstructElement.SetAttribute("MojFormat", CPMembers(idx).MojFormat.ToString)
                                    GrParent.AppendChild(PstructElement)

                                Case CPMember.CPOption.FUNCTIONTUPLE
                                    ' Without a function the entry keeps only its Direction
                                    ' attribute. It is still appended to the chain below.
                                    If CPMembers(idx).CPInnerFunction Is Nothing Then
                                        Exit Select
                                    End If

                                    ' This block writes the InnerFunction layout used throughout
                                    ' the method, taken from this chain entry's function.
                                    Dim InnerFunctionNode As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunction")
                                    Dim GrandParentElement As System.Xml.XmlElement
                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionIsLocal")
                                    Dim GrandParentCDataSection As System.Xml.XmlCDataSection
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMembers(idx).CPInnerFunction.FunctionIsLocal))
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionItemName")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionItemName)
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionName")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionName)
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionStandardOrder")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMembers(idx).CPInnerFunction.FunctionStandardOrder))
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionExpression")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionExpression)
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionWithExpression")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.WithExpression)
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    GrandParentElement = Me.QueryDocument.CreateElement("FunctionHelperExpression")
                                    GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionHelperExpression)
                                    GrandParentElement.AppendChild(GrandParentCDataSection)
                                    InnerFunctionNode.AppendChild(GrandParentElement)

                                    If Not (CPMembers(idx).CPInnerFunction.FunctionParameters Is Nothing) AndAlso _
                                        CPMembers(idx).CPInnerFunction.FunctionParameters.Count > 0 Then
                                        Dim GrandGrandParentElement As System.Xml.XmlElement
                                        GrandGrandParentElement = Me.QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                        Dim GPar As System.Xml.XmlElement
                                        ' Parameters again follow collection order and use the
                                        ' same seven-element layout as everywhere else in this
                                        ' method.
                                        For Each InnerFunctionParameter As Server.CPInnerFunctionParameter In CPMembers(idx).CPInnerFunction.FunctionParameters
                                            GPar = Me.QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpressionConnector")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterExpressionConnector))
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpression")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterExpression)
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterIsNumeric")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterIsNumeric))
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterOperator")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterOperator))
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueNumeric")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterValueNumeric))
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueExpression")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterValueExpression)
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandParentElement = Me.QueryDocument.CreateElement("ParameterMembersExpression")
                                            GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterMembersExpression)
                                            GrandParentElement.AppendChild(GrandParentCDataSection)
                                            GPar.AppendChild(GrandParentElement)

                                            GrandGrandParentElement.AppendChild(GPar)
                                        Next

                                        InnerFunctionNode.AppendChild(GrandGrandParentElement)
                                    End If
                                    ' For chain entries the function hangs under that
                                    ' entry's own element, not under InnerFunctions.
                                    GrParent.AppendChild(InnerFunctionNode)

                            End Select
                            ParentElement.AppendChild(GrParent)
                        Next
                        ' The chain container is appended after any DescendantLevel element and
                        ' before InnerFunctions.
                        ChildNode.AppendChild(ParentElement)
                    End If

                End If

                ' Only the selected member's own function goes into InnerFunctions here.
                ' Ancestor functions sit under their chain entries, so this container holds at
                ' most one entry.
                Try
                    ' This test always passes, since the branch requires CPMember's function. The
                    ' Try only means that a failure while building the function leaves
                    ' InnerFunctions empty.
                    If (Not CPMember.CPInnerFunction Is Nothing) Then
                        Dim InnerFunctionNode As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunction")
                        Dim GrandParentElement As System.Xml.XmlElement
                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionIsLocal")
                        Dim GrandParentCDataSection As System.Xml.XmlCDataSection
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMember.CPInnerFunction.FunctionIsLocal))
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionItemName")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMember.CPInnerFunction.FunctionItemName)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionName")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMember.CPInnerFunction.FunctionName)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionStandardOrder")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMember.CPInnerFunction.FunctionStandardOrder))
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMember.CPInnerFunction.FunctionExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionWithExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMember.CPInnerFunction.WithExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionHelperExpression")
                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMember.CPInnerFunction.FunctionHelperExpression)
                        GrandParentElement.AppendChild(GrandParentCDataSection)
                        InnerFunctionNode.AppendChild(GrandParentElement)

                        If Not (CPMember.CPInnerFunction.FunctionParameters Is Nothing) AndAlso _
                            CPMember.CPInnerFunction.FunctionParameters.Count > 0 Then
                            Dim GrandGrandParentElement As System.Xml.XmlElement
                            GrandGrandParentElement = Me.QueryDocument.CreateElement("QueryAxisFunctionParameters")
                            Dim GPar As System.Xml.XmlElement
                            For Each InnerFunctionParameter As Server.CPInnerFunctionParameter In CPMember.CPInnerFunction.FunctionParameters
                                GPar = Me.QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpressionConnector")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterExpressionConnector))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterIsNumeric")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterIsNumeric))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterOperator")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterOperator))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueNumeric")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterValueNumeric))
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterValueExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterMembersExpression")
                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterMembersExpression)
                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                GPar.AppendChild(GrandParentElement)

                                GrandGrandParentElement.AppendChild(GPar)
                            Next

                            InnerFunctionNode.AppendChild(GrandGrandParentElement)
                        End If
                        GrandParentInnerFuncs.AppendChild(InnerFunctionNode)
                    End If
                Catch ex As Exception
                End Try
                ' Attached even when empty, for example when writing the function threw.
                ChildNode.AppendChild(GrandParentInnerFuncs)
            Else
                ' A CPLevel without an inner function fails this type test and takes the final
                ' Else, as do LocalCalculatedMember, LocalCalculatedSet, NamedSet and any other
                ' type. The Nothing test does not change the outcome, because the GetType calls
                ' above already need ServerObject.
                If Not PO.ServerObject Is Nothing AndAlso _
                    (PO.ServerObject.GetType() Is GetType(Server.CPMember)) Then

                    ' Reached for a CPMember without an inner function, and also for a CPLevel
                    ' without one.
                    ChildNode.SetAttribute("Direction", DeclaredName(CType(PO.ServerObject, Server.CPMember).CPMemberOption))

                    ' This is the same DescendantLevel element as in the inner-function branch,
                    ' and it is the first child written here.
                    If Not CType(PO.ServerObject, Server.CPMember).DescendantLevel Is Nothing Then
                        Dim ParentElement As System.Xml.XmlElement
                        ParentElement = Me.QueryDocument.CreateElement("DescendantLevel")
                        ' Only the level's unique name is stored. A level's hierarchy and caption
                        ' are written only for DESCENDANTS chain entries.
                        ParentElement.SetAttribute("name", CType(PO.ServerObject, Server.CPMember).DescendantLevel.UniqueName)
                        ChildNode.AppendChild(ParentElement)
                    End If

                    ' For TUPLE, UniqueName is replaced by the tuple's member list, the same
                    ' value stored as TUPLE_UN.
                    If CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.TUPLE Then
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ' TUPLE stores six TUPLE_ attributes and ten math operand attributes
                        ' directly on the member element, where parent chain entries use child
                        ' elements.
                        ChildNode.SetAttribute("TUPLE_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("TUPLE_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("TUPLE_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)

                        ChildNode.SetAttribute("MathBaseMemberCaption", CType(PO.ServerObject, Server.CPMember).MathBaseMemberCaption)
                        ChildNode.SetAttribute("MathBaseMemberUniqueName", CType(PO.ServerObject, Server.CPMember).MathBaseMemberUniqueName)
                        ChildNode.SetAttribute("MathBaseMemberWithExpression", CType(PO.ServerObject, Server.CPMember).MathBaseMemberWithExpression)

                        ChildNode.SetAttribute("MathAddedMemberCaption", CType(PO.ServerObject, Server.CPMember).MathAddedMemberCaption)
                        ChildNode.SetAttribute("MathAddedMemberUniqueName", CType(PO.ServerObject, Server.CPMember).MathAddedMemberUniqueName)
                        ChildNode.SetAttribute("MathAddedMemberWithExpression", CType(PO.ServerObject, Server.CPMember).MathAddedMemberWithExpression)

                        ChildNode.SetAttribute("MathFormatStringByUser", CType(PO.ServerObject, Server.CPMember).MathFormatStringByUser)
                        ChildNode.SetAttribute("MathCaptionByUser", CType(PO.ServerObject, Server.CPMember).MathCaptionByUser)
                        ChildNode.SetAttribute("MathSolveOrder", CType(PO.ServerObject, Server.CPMember).MathSolveOrder)
                        ChildNode.SetAttribute("MathOperationType", CType(PO.ServerObject, Server.CPMember).MathOperationType)
                    ElseIf CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.CROSSJOIN OrElse CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.CPOption_Math Then
                        ' CROSSJOIN and Math (a calculated member made in a list) keep the
                        ' member's own UniqueName, unlike TUPLE, and write both the tuple and the
                        ' math operand attributes.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).UniqueName)
                        ' CROSSJOIN and CPOption_Math write the same six TUPLE_ attributes and ten
                        ' math attributes as TUPLE. Only the source of UniqueName differs.
                        ChildNode.SetAttribute("TUPLE_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("TUPLE_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("TUPLE_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)
                        ChildNode.SetAttribute("MathBaseMemberCaption", CType(PO.ServerObject, Server.CPMember).MathBaseMemberCaption)
                        ChildNode.SetAttribute("MathBaseMemberUniqueName", CType(PO.ServerObject, Server.CPMember).MathBaseMemberUniqueName)
                        ChildNode.SetAttribute("MathBaseMemberWithExpression", CType(PO.ServerObject, Server.CPMember).MathBaseMemberWithExpression)

                        ChildNode.SetAttribute("MathAddedMemberCaption", CType(PO.ServerObject, Server.CPMember).MathAddedMemberCaption)
                        ChildNode.SetAttribute("MathAddedMemberUniqueName", CType(PO.ServerObject, Server.CPMember).MathAddedMemberUniqueName)
                        ChildNode.SetAttribute("MathAddedMemberWithExpression", CType(PO.ServerObject, Server.CPMember).MathAddedMemberWithExpression)

                        ChildNode.SetAttribute("MathFormatStringByUser", CType(PO.ServerObject, Server.CPMember).MathFormatStringByUser)
                        ChildNode.SetAttribute("MathCaptionByUser", CType(PO.ServerObject, Server.CPMember).MathCaptionByUser)
                        ChildNode.SetAttribute("MathSolveOrder", CType(PO.ServerObject, Server.CPMember).MathSolveOrder)
                        ChildNode.SetAttribute("MathOperationType", CType(PO.ServerObject, Server.CPMember).MathOperationType)

                    ElseIf CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.Ancestor Then
                        ' Ancestor, PeriodsToDate and ParallelPeriod store only the tuple
                        ' attributes, with no math operands.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("TUPLE_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("TUPLE_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)
                    ElseIf CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.PeriodsToDate Then
                        ' PeriodsToDate is written exactly like Ancestor, attribute for attribute.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("TUPLE_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("TUPLE_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)
                    ElseIf CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.ParallelPeriod Then
                        ' ParallelPeriod is the same again, so these three branches have to be
                        ' changed together to keep their stored forms alike.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("TUPLE_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("TUPLE_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("TUPLE_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)
                    ElseIf CType(PO.ServerObject, Server.CPMember).CPMemberOption = AdomdInterop.Server.CPMember.CPOption.MATHFUNCTION Then
                        ' MATHFUNCTION stores the same tuple values under SET_ names, matching
                        ' the SET_ elements used in parent chain entries.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ' MATHFUNCTION uses six SET_ attributes in place of the TUPLE_ ones, each
                        ' filled from the same property as its TUPLE_ counterpart.
                        ChildNode.SetAttribute("SET_CAPTION", CType(PO.ServerObject, Server.CPMember).TupleCaption)
                        ChildNode.SetAttribute("SET_UN", CType(PO.ServerObject, Server.CPMember).TupleMembersUN)
                        ChildNode.SetAttribute("SET_HIERARCHIES", CType(PO.ServerObject, Server.CPMember).TupleHierarchiesUN)
                        ChildNode.SetAttribute("SET_DIMENSIONS", CType(PO.ServerObject, Server.CPMember).TupleDimensionsUN)
                        ChildNode.SetAttribute("SET_WITHEXPRESSION", CType(PO.ServerObject, Server.CPMember).TupleWithMemberExpression)
                        ChildNode.SetAttribute("SET_WITHEXPRESSION_STRINGS", CType(PO.ServerObject, Server.CPMember).TupleWithExpressionPack)
                    Else
                        ' Any other option stores the unique name of the member's Parent, so
                        ' Parent has to be set for those options.
                        ChildNode.SetAttribute("UniqueName", CType(PO.ServerObject, Server.CPMember).Parent.UniqueName)
                    End If

                    ' Repeats the parent-chain writer of the inner-function branch: the same
                    ' nearest-first walk, the same synthetic CURRENT_MEMBER entry, and the
                    ' same outermost-first output. A change to the stored chain format has to
                    ' be made in both places.
                    If Not (CType(PO.ServerObject, Server.CPMember).ParentCPMember Is Nothing) Then
                        ' These declarations live inside this If, apart from the same-named
                        ' variables of the inner-function branch.
                        Dim CPMember As Server.CPMember = CType(PO.ServerObject, Server.CPMember)
                        Dim CPMTemp As Server.CPMember = CPMember.ParentCPMember
                        Dim CPMembers As Server.CPMembers = New Server.CPMembers
                        Dim PrevCPMTempCPMemberOption As AdomdInterop.Server.CPMember.CPOption = Nothing
                        Do Until CPMTemp Is Nothing
                            CPMembers.Add(CPMTemp, True)
                            If Not (CPMTemp.ParentCPMember Is Nothing) Then
                                CPMTemp = CPMTemp.ParentCPMember
                                PrevCPMTempCPMemberOption = CPMTemp.CPMemberOption
                            Else
                                CPMTemp = Nothing
                                ' Same rule as in the inner-function branch: the synthetic
                                ' entry is added only when the last option read is not
                                ' CURRENT_MEMBER. A single-parent chain compares the enum
                                ' default.
                                If (Not CPMember.ParentCPMember Is Nothing) AndAlso PrevCPMTempCPMemberOption <> AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER Then
                                    Dim CurrentCPMember As Server.CPMember = New Server.CPMember(CPMember.Parent, True, True)
                                    CurrentCPMember.CPMemberOption = AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER
                                    CPMembers.Add(CurrentCPMember, True)
                                End If
                            End If
                        Loop

                        ' The direct parent was added first, so this count is always positive
                        ' here, as in the first writer.
                        If (CPMembers.Count > 0) Then
                            ' A CPMember without an inner function gets this chain container but
                            ' no InnerFunctions element. The container follows any DescendantLevel
                            ' child.
                            Dim ParentElement As System.Xml.XmlElement = Me.QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                            ' Counts down so the outermost entry, or the synthetic current
                            ' member, is written first.
                            For idx As Integer = CPMembers.Count - 1 To 0 Step -1
                                Dim GrParent As System.Xml.XmlElement = Me.QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                ' Here, too, Direction uses ToString, even though the member
                                ' element in this branch got its Direction from DeclaredName.
                                GrParent.SetAttribute("Direction", CPMembers(idx).CPMemberOption.ToString)

                                Dim PstructElement As System.Xml.XmlElement
                                ' The cases match the first writer one for one, with the same
                                ' elements and the same sources. A stored chain therefore has the
                                ' same form whichever branch wrote it.
                                Select Case CPMembers(idx).CPMemberOption
                                    Case AdomdInterop.Server.CPMember.CPOption.CURRENT_MEMBER
                                        PstructElement = Me.QueryDocument.CreateElement("MUN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).UniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MC")
                                        PstructElement.SetAttribute("name", CPMembers(idx).Caption)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.Ancestor
                                        PstructElement = Me.QueryDocument.CreateElement("MUN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).UniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MC")
                                        PstructElement.SetAttribute("name", CPMembers(idx).Caption)
                                        GrParent.AppendChild(PstructElement)
                                        If Not (CPMembers(idx).MathBaseMemberUniqueName Is Nothing) Then
                                            PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                            PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberUniqueName)
                                            GrParent.AppendChild(PstructElement)
                                        End If
                                        If Not (CPMembers(idx).MathBaseMemberCaption Is Nothing) Then
                                            PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberCaption")
                                            PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberCaption)
                                            GrParent.AppendChild(PstructElement)
                                        End If

                                    ' As in the first writer, DESCENDANTS needs a DescendantLevel
                                    ' with a Heirarchy, and no Try surrounds this code.
                                    Case AdomdInterop.Server.CPMember.CPOption.DESCENDANTS
                                        PstructElement = Me.QueryDocument.CreateElement("LEVEL_UN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.UniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("HIERARCHY_UN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.Heirarchy.UniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("LEVEL_CAPTION")
                                        PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.Caption)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("LEVEL_WITHEXPRESSION")
                                        PstructElement.SetAttribute("name", CPMembers(idx).WithMemberExpression)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.MATHFUNCTION, AdomdInterop.Server.CPMember.CPOption.MOVING_AVGCHILDREN
                                        PstructElement = Me.QueryDocument.CreateElement("SET_UN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).TupleMembersUN)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("HIERARCHY_UN")
                                        PstructElement.SetAttribute("name", CPMembers(idx).Heirarchy.UniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("SET_CAPTION")
                                        PstructElement.SetAttribute("name", CPMembers(idx).TupleCaption)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("SET_WITHEXPRESSION")
                                        PstructElement.SetAttribute("name", CPMembers(idx).WithMemberExpression)
                                        GrParent.AppendChild(PstructElement)

                                        PstructElement = Me.QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS")
                                        PstructElement.SetAttribute("name", CPMembers(idx).TupleWithExpressionPack)
                                        GrParent.AppendChild(PstructElement)

                                        PstructElement = Me.QueryDocument.CreateElement("SET_HIERARCHIES")
                                        PstructElement.SetAttribute("name", CPMembers(idx).TupleHierarchiesUN)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("SET_DIMENSIONS")
                                        PstructElement.SetAttribute("name", CPMembers(idx).TupleDimensionsUN)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.CROSSJOIN
                                        PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberCaption")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberCaption)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberUniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathBaseMemberWithExpression")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathBaseMemberWithExpression)
                                        GrParent.AppendChild(PstructElement)

                                        PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberCaption")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberCaption)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberUniqueName")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberUniqueName)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathAddedMemberWithExpression")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathAddedMemberWithExpression)
                                        GrParent.AppendChild(PstructElement)

                                        PstructElement = Me.QueryDocument.CreateElement("MathOperationType")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathOperationType)
                                        GrParent.AppendChild(PstructElement)

                                        PstructElement = Me.QueryDocument.CreateElement("MathFormatStringByUser")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathFormatStringByUser)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathCaptionByUser")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathCaptionByUser)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MathSolveOrder")
                                        PstructElement.SetAttribute("name", CPMembers(idx).MathSolveOrder)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.FIRST_CHILD_TIME
                                        PstructElement = Me.QueryDocument.CreateElement("DescendantLevel")
                                        PstructElement.SetAttribute("name", CPMembers(idx).DescendantLevel.UniqueName)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.LAG_MEMBER
                                        PstructElement = Me.QueryDocument.CreateElement("Lag")
                                        PstructElement.SetAttribute("name", CPMembers(idx).Lag.ToString)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.TIME_MOVING_AVG
                                        PstructElement = Me.QueryDocument.CreateElement("MojPomak")
                                        PstructElement.SetAttribute("MojPomak", CPMembers(idx).MojPomak.ToString)
                                        GrParent.AppendChild(PstructElement)
                                        PstructElement = Me.QueryDocument.CreateElement("MojFormat")
                                        PstructElement.SetAttribute("MojFormat", CPMembers(idx).MojFormat.ToString)
                                        GrParent.AppendChild(PstructElement)

                                    Case AdomdInterop.Server.CPMember.CPOption.FUNCTIONTUPLE
                                        ' A FUNCTIONTUPLE entry without a function is still
                                        ' appended with only its Direction, as in the first
                                        ' writer.
                                        If CPMembers(idx).CPInnerFunction Is Nothing Then
                                            Exit Select
                                        End If

                                        Dim InnerFunctionNode As System.Xml.XmlElement = Me.QueryDocument.CreateElement("InnerFunction")
                                        Dim GrandParentElement As System.Xml.XmlElement
                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionIsLocal")
                                        Dim GrandParentCDataSection As System.Xml.XmlCDataSection
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMembers(idx).CPInnerFunction.FunctionIsLocal))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionItemName")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionItemName)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionName")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionName)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionStandardOrder")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(CPMembers(idx).CPInnerFunction.FunctionStandardOrder))
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionWithExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.WithExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        GrandParentElement = Me.QueryDocument.CreateElement("FunctionHelperExpression")
                                        GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(CPMembers(idx).CPInnerFunction.FunctionHelperExpression)
                                        GrandParentElement.AppendChild(GrandParentCDataSection)
                                        InnerFunctionNode.AppendChild(GrandParentElement)

                                        If Not (CPMembers(idx).CPInnerFunction.FunctionParameters Is Nothing) AndAlso _
                                            CPMembers(idx).CPInnerFunction.FunctionParameters.Count > 0 Then
                                            Dim GrandGrandParentElement As System.Xml.XmlElement
                                            GrandGrandParentElement = Me.QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                            Dim GPar As System.Xml.XmlElement
                                            For Each InnerFunctionParameter As Server.CPInnerFunctionParameter In CPMembers(idx).CPInnerFunction.FunctionParameters
                                                GPar = Me.QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpressionConnector")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterExpressionConnector))
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterExpression")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterExpression)
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterIsNumeric")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterIsNumeric))
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterOperator")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterOperator))
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueNumeric")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(Xml.XmlConvert.ToString(InnerFunctionParameter.ParameterValueNumeric))
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterValueExpression")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterValueExpression)
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandParentElement = Me.QueryDocument.CreateElement("ParameterMembersExpression")
                                                GrandParentCDataSection = Me.QueryDocument.CreateCDataSection(InnerFunctionParameter.ParameterMembersExpression)
                                                GrandParentElement.AppendChild(GrandParentCDataSection)
                                                GPar.AppendChild(GrandParentElement)

                                                GrandGrandParentElement.AppendChild(GPar)
                                            Next

                                            InnerFunctionNode.AppendChild(GrandGrandParentElement)
                                        End If
                                        ' The function again hangs under the chain entry itself,
                                        ' because the member element in this branch has no
                                        ' InnerFunctions container.
                                        GrParent.AppendChild(InnerFunctionNode)

                                End Select
                                ParentElement.AppendChild(GrParent)
                            Next
                            ' The container joins the member element before PrepareTimeMembers
                            ' runs, so that call receives the element with its parent chain
                            ' already in place.
                            ChildNode.AppendChild(ParentElement)
                        End If
                    End If
                Else
                    ' Other server objects, or none, keep PO.UniqueName, the value already set
                    ' above.
                    ChildNode.SetAttribute("UniqueName", PO.UniqueName)
                End If
            End If

            '	Add the Child Node into ParentNode 
            PrepareTimeMembers(PO, ChildNode)
            ' AppendChild on a node that already has a parent removes it from there first.
            ' Appending again after PrepareTimeMembers therefore moves the element to the end
            ' of the group instead of adding a copy. Each selected object ends up as exactly
            ' one QueryAxisMember.
            ParentNodeMem.AppendChild(ChildNode)

        Next
        ' Reached only when at least one object was written. This save persists the new
        ' members.
        Me.QueryDocument.Save(Me.ItemFile)

    End Sub


End Class
