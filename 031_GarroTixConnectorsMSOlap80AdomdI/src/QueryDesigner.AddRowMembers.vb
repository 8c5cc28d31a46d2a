' Serialises the row axis's members into the QueryDocument XML and saves the result to ItemFile,
' turning each ParserObject into one QueryAxisMember element. The order of work matters: find or
' create the axis element and its containers, clear the member list in the XML and in memory,
' save, collect clones, then write and save again. Each element gets common attributes first and
' type-specific data after; CPLevel and CPMember objects carrying an inner function also get an
' InnerFunctions element, and CPMember ancestor chains become a parent-member list written
' outermost first. The mvarItemRowAxis and mvarRowParserObjects fields written here are the same
' ones GetRowMembers and AddRowFunctions read, so this method decides what those methods find
' next. Option Strict On is why every narrowing step is spelled out with CType, such as enum
' values turned into Integer before XmlConvert formats them.
Option Strict On

Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports GarroTix.Utility
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

    ''' <summary>
    ''' Rebuilds the QueryAxisMembers list of the row axis from MyParserObjects. Old entries are
    ''' removed, one QueryAxisMember element is written per non-Nothing clone, and the clones
    ''' are kept in mvarRowParserObjects. The QueryAxisFunctions container is found or created,
    ''' but its content is left as it was.
    ''' </summary>
    Public Sub AddRowMembers(ByRef MyParserObjects As ParserObjects)
        ' Without a document nothing happens at all: mvarRowParserObjects is not cleared and
        ' the file is not touched.
        If QueryDocument Is Nothing Then
            ' Leaving here also skips PrepareTimeMembers and both saves. The Sub has no return
            ' value, so a caller cannot tell this early exit apart from a normal run except by
            ' looking at the file or at mvarRowParserObjects, which are both left exactly as they
            ' were before the call.
            Return
        End If

        ' These locals hold the row axis's member container, the element built for the current
        ' item, and the functions container. Both containers are settled before the member loop
        ' starts, and the loop only ever appends into mvarItemAxisMembers.
        Dim mvarItemAxisMembers As XmlElement = Nothing
        ' One fresh QueryAxisMember element is assigned to this variable per item in the write
        ' loop; the previous item's element has already been appended to the container by then, so
        ' overwriting the variable loses nothing.
        Dim mvarItemAxisMember As XmlElement = Nothing
        ' The functions container is only looked up or created in this method; its children are
        ' never read, removed or added here.
        Dim mvarItemAxisFunctions As XmlElement = Nothing

        ' When no row axis is held yet, a fresh QueryRowAxis with an empty QueryAxisMembers
        ' and QueryAxisFunctions is built, so the lookups below find both containers already
        ' set.
        If mvarItemRowAxis Is Nothing Then
            ' The new axis is stored in mvarItemRowAxis, the same field GetRowMembers reads
            ' members from and AddRowFunctions writes functions under, so later calls in this
            ' class work on this element instead of building another one.
            mvarItemRowAxis = QueryDocument.CreateElement("QueryRowAxis")
            ' Both containers start empty here, so the RemoveAll step further down finds no
            ' children in this member container and leaves it untouched.
            mvarItemAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            mvarItemAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")

            ' Members come before functions under the axis, the same order AddRowFunctions uses
            ' when it builds a new axis, so the layout is the same whichever of the two methods
            ' creates the axis first.
            mvarItemRowAxis.AppendChild(mvarItemAxisMembers)
            mvarItemRowAxis.AppendChild(mvarItemAxisFunctions)
        Else
            ' Existing children are searched only when the held element really is a
            ' QueryRowAxis; for any other name both containers stay Nothing and new ones are
            ' appended below.
            If mvarItemRowAxis.Name.Equals("QueryRowAxis") Then
                ' The Count test keeps the loop from running on an axis with no children; both
                ' containers then stay Nothing here and are created by the checks that follow.
                If Not mvarItemRowAxis.ChildNodes Is Nothing AndAlso mvarItemRowAxis.ChildNodes.Count > 0 Then
                    ' The loop variable is typed XmlElement, so every child of the axis has to be
                    ' an element; a text or comment node among the children fails the cast with
                    ' InvalidCastException.
                    For Each QueryAxisElement As XmlElement In mvarItemRowAxis.ChildNodes
                        ' A duplicate name overwrites the earlier match. With two QueryAxisMembers
                        ' children the last one is cleared and filled, while the first one keeps
                        ' its old entries in the saved file.
                        Select Case QueryAxisElement.Name
                            Case "QueryAxisMembers"
                                mvarItemAxisMembers = QueryAxisElement
                            Case "QueryAxisFunctions"
                                mvarItemAxisFunctions = QueryAxisElement
                        End Select
                    Next
                End If
            End If
        End If
        ' From here on both containers are non-Nothing, which the member loop relies on when
        ' it appends each entry.
        If mvarItemAxisMembers Is Nothing Then
            ' A container created at this point is appended after whatever children the axis
            ' already has, so in this case QueryAxisMembers can end up after QueryAxisFunctions in
            ' the saved file.
            mvarItemAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            mvarItemRowAxis.AppendChild(mvarItemAxisMembers)
        Else
            ' RemoveAll runs only when there are children, so a container with no children
            ' keeps any attributes it has.
            If Not mvarItemAxisMembers.ChildNodes Is Nothing AndAlso mvarItemAxisMembers.ChildNodes.Count > 0 Then
                ' XmlElement.RemoveAll drops every child and every attribute of the container,
                ' so the row members are replaced wholesale rather than merged with what the
                ' file held before.
                mvarItemAxisMembers.RemoveAll()
            End If
        End If
        ' AddRowFunctions clears this container, but here it is only added when missing and its
        ' content is never touched, so rewriting the row members does not drop the row functions
        ' that were saved before.
        If mvarItemAxisFunctions Is Nothing Then
            mvarItemAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
            mvarItemRowAxis.AppendChild(mvarItemAxisFunctions)
        End If


        ' This save runs before the input checks. An early return below, for a Nothing or
        ' empty MyParserObjects or when every clone is Nothing, therefore still leaves the
        ' file with an empty row-member list. If an exception escapes the loop further down,
        ' the file also keeps this cleared state, because the filled document is only saved at
        ' the end.
        QueryDocument.Save(ItemFile)

        ' The in-memory list is emptied at the same point as the XML list, so both describe an
        ' empty row axis when the method returns early.
        If Not mvarRowParserObjects Is Nothing Then
            ' Clear empties the existing collection object rather than replacing it, so any other
            ' reference to the same collection sees the new content. If the field is Nothing it
            ' stays Nothing here; GetRowMembers is one place that creates it, with New
            ' ParserObjects(True, True).
            mvarRowParserObjects.Clear()
        End If

        ' A Nothing argument is handled like an empty collection: the row members end up empty
        ' both in mvarRowParserObjects and in the file saved just above.
        If MyParserObjects Is Nothing Then
            Return
        End If

        If MyParserObjects.Count <= 0 Then
            Return
        End If


        ' This variable is reused for every entry and holds only the latest Clone result, so it
        ' carries nothing from one item to the next that matters after the Add below.
        Dim myParserObject As ParserObject

        ' MyParserObjects is passed ByRef, but this method never assigns to it, so the caller's
        ' variable still refers to the same collection when the method returns.
        For Each item As ParserObject In MyParserObjects
            ' Each entry is stored as whatever Clone returns; a Nothing result is skipped, so
            ' the written list can be shorter than MyParserObjects.
            myParserObject = item.Clone
            If Not myParserObject Is Nothing Then
                ' Add is called without creating mvarRowParserObjects first, so the field must
                ' already hold a collection whenever MyParserObjects has entries; otherwise this
                ' line throws NullReferenceException. Once filled here, GetRowMembers returns this
                ' collection as it is, because it reads the file only while the collection is
                ' empty.
                mvarRowParserObjects.Add(myParserObject)
            End If
        Next

        ' After cloning the list can still be empty when every Clone returned Nothing; the
        ' file then keeps the cleared list saved above.
        If mvarRowParserObjects Is Nothing Then
            Return
        End If
        If mvarRowParserObjects.Count <= 0 Then
            Return
        End If


        ' Members are written in the order of mvarRowParserObjects, which follows
        ' MyParserObjects with Nothing clones left out.
        For Each item As ParserObject In mvarRowParserObjects

            ' Every node must be created through QueryDocument; XmlNode.AppendChild throws
            ' when a node belongs to another document.
            mvarItemAxisMember = QueryDocument.CreateElement("QueryAxisMember")
            ' The type attribute holds the string form of ObjectType, and the Hierarchy test
            ' just below compares that same string.
            mvarItemAxisMember.SetAttribute("type", item.ObjectType.ToString)
            ' The seven attributes from type through IsVisible are written for every item, in this
            ' order and before any type-specific data, so every QueryAxisMember carries them
            ' whatever kind of ServerObject it wraps.
            mvarItemAxisMember.SetAttribute("DimensionUniqueName", item.DimensionUniqueName)
            ' The attribute name is spelled HeirarchyUniqueName here; code reading the file
            ' has to use exactly this key.
            mvarItemAxisMember.SetAttribute("HeirarchyUniqueName", item.HierarchyUniqueName)

            ' The test compares text, so it relies on the string form of ObjectType being exactly
            ' Hierarchy with the same case; any value whose text differs takes the Else branch and
            ' stores LevelUniqueName instead.
            If item.ObjectType.ToString = "Hierarchy" Then
                ' For a hierarchy, the LevelUniqueName attribute holds the PivotTableString of
                ' the server object, not a level name. ServerObject must be a Heirarchy here,
                ' or the cast throws InvalidCastException.
                mvarItemAxisMember.SetAttribute("LevelUniqueName", CType(item.ServerObject, Heirarchy).PivotTableString)
            Else
                ' Every type other than Hierarchy stores its own LevelUniqueName here, so what
                ' this attribute means depends on the type attribute written above it.
                mvarItemAxisMember.SetAttribute("LevelUniqueName", item.LevelUniqueName)
            End If


            ' LevelDepth is converted with ToString rather than XmlConvert, so code reading it
            ' back has to parse whatever ToString produces for the property's type.
            mvarItemAxisMember.SetAttribute("LevelDepth", item.LevelDepth.ToString)
            ' XmlConvert writes booleans as "true" or "false" in lower case, unlike
            ' Boolean.ToString, which gives "True" and "False".
            mvarItemAxisMember.SetAttribute("IsIncluded", XmlConvert.ToString(item.IsIncluded))
            ' The attribute name is IsVisible while the property read is spelled Isvisible; only
            ' the attribute spelling is what ends up in the file.
            mvarItemAxisMember.SetAttribute("IsVisible", XmlConvert.ToString(item.Isvisible))

            ' These tests compare the exact runtime type, so an object of a subclass matches
            ' none of them. ServerObject is dereferenced here without a check, so every item
            ' needs a server object by this point.
            If item.ServerObject.GetType Is GetType(LocalCalculatedMember) Then
                ' Expression is stored as MdxExpression, and the ParentMember and Name attributes
                ' below are written only for this type, not for local calculated sets or named
                ' sets.
                mvarItemAxisMember.SetAttribute("MdxExpression", CType(item.ServerObject, LocalCalculatedMember).Expression)
                ' A local calculated member must have a ParentMember; the parent's unique name
                ' is what gets stored.
                mvarItemAxisMember.SetAttribute("ParentMember", CType(item.ServerObject, LocalCalculatedMember).ParentMember.UniqueName)
                mvarItemAxisMember.SetAttribute("Name", CType(item.ServerObject, LocalCalculatedMember).Name)
            End If

            ' Each of these tests compares the exact runtime type, and an object has only one, so
            ' at most one of the LocalCalculatedMember, LocalCalculatedSet and NamedSet blocks
            ' runs for an item; all three write the attribute name MdxExpression, each from a
            ' different property.
            If item.ServerObject.GetType Is GetType(LocalCalculatedSet) Then
                mvarItemAxisMember.SetAttribute("MdxExpression", CType(item.ServerObject, LocalCalculatedSet).Expression)
            End If

            If item.ServerObject.GetType Is GetType(NamedSet) Then
                mvarItemAxisMember.SetAttribute("MdxExpression", CType(item.ServerObject, NamedSet).SetExpression)
                ' For a named set, MdxExpression holds SetExpression and the Dimensions
                ' attribute holds SetDimensions.
                mvarItemAxisMember.SetAttribute("Dimensions", CType(item.ServerObject, NamedSet).SetDimensions)
            End If

            ' DefinitionString is written for every CPMember, whatever its option.
            If item.ServerObject.GetType Is GetType(CPMember) Then
                ' The attribute is set before the choice between the two CPMember paths below, so
                ' it is present whichever path handles the item.
                mvarItemAxisMember.SetAttribute("DefinitionString", CType(item.ServerObject, CPMember).DefinitionString)
            End If
            ' This repeats the exact-type test from above, so the Pomak attributes are written
            ' only for objects whose runtime type is CPMember itself, never for a subclass of it.
            If item.ServerObject.GetType Is GetType(CPMember) Then
                ' The MojPomak and MojFormat attributes are written for every Pomak member,
                ' whichever path below then handles it.
                If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.Pomak Then
                    ' MojPomak and MojFormat are handed to SetAttribute as they are here, whereas
                    ' the parent-member lists below call ToString on the same two properties and
                    ' therefore need them to be non-Nothing there.
                    mvarItemAxisMember.SetAttribute("MojPomak", CType(item.ServerObject, CPMember).MojPomak)
                    mvarItemAxisMember.SetAttribute("MojFormat", CType(item.ServerObject, CPMember).MojFormat)
                End If
            End If

            ' From here each item takes exactly one of four paths: a CPLevel with an inner
            ' function, a CPMember with an inner function, a CPMember without one, or anything
            ' else, which only gets item.UniqueName. A CPLevel without an inner function takes
            ' the last path.
            If item.ServerObject IsNot Nothing AndAlso item.ServerObject.GetType Is GetType(CPLevel) AndAlso Not CType(item.ServerObject, CPLevel).CPInnerFunction Is Nothing Then

                ' UniqueName is taken from the wrapped Level, not from item.UniqueName.
                mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPLevel).Level.UniqueName)

                ' oCPLevel is the typed view of ServerObject used for the level's own function
                ' further down; the ancestor walk begins at its ParentCPLevel, so the level itself
                ' never appears among its ancestors.
                Dim oCPLevel As CPLevel = CType(item.ServerObject, CPLevel)
                ' One InnerFunctions element gathers the ancestors' functions and then the level's
                ' own function, and it is attached to the member only after both steps have run,
                ' whatever either of them caught.
                Dim mvarItemInnerFunctions As XmlElement = QueryDocument.CreateElement("InnerFunctions")

                ' The chain of parent calculations is collected nearest-first and then written
                ' in reverse. The outermost calculation therefore comes first in
                ' InnerFunctions and this level's own function comes last. Example: with C
                ' whose parent is B whose parent is A, the list holds B, A and the element
                ' order is A, B, C.
                If Not CType(item.ServerObject, CPLevel).ParentCPLevel Is Nothing Then
                    ' daj redosled 
                    Dim oCurrentCPLevel As CPLevel = oCPLevel.ParentCPLevel
                    ' The list is created new for each item, so ancestor chains of different items
                    ' never mix in it.
                    Dim myCpLevels As CPLevels = New CPLevels()
                    ' Trace: a level whose parent is B, whose parent is A, with A's parent
                    ' Nothing. Pass one adds B and moves the cursor to A; pass two adds A, finds
                    ' no parent and sets the cursor to Nothing, which ends the loop with B at
                    ' index 0 and A at index 1.
                    While Not oCurrentCPLevel Is Nothing
                        ' The local list only serves to reverse the order; it is not kept
                        ' after this item.
                        myCpLevels.Add(oCurrentCPLevel, True)
                        ' The walk ends only at a ParentCPLevel of Nothing, so the chain must
                        ' not loop back on itself or this never finishes.
                        If Not oCurrentCPLevel.ParentCPLevel Is Nothing Then oCurrentCPLevel = oCurrentCPLevel.ParentCPLevel Else oCurrentCPLevel = Nothing
                    End While
                    ' The walk starts from a parent already known to be non-Nothing, so at least
                    ' one Add call has been made by now; this test only guards the countdown loop
                    ' that follows.
                    If myCpLevels.Count > 0 Then
                        ' Counting down from Count - 1 to 0 writes the root-most ancestor
                        ' first; with an empty list the body never runs.
                        For counter As Integer = myCpLevels.Count - 1 To 0 Step -1

                            ' The Try is per ancestor, and its Catch is empty: an exception while
                            ' writing one ancestor's function is not reported anywhere, and the
                            ' loop continues with the next counter value.
                            Try
                                ' An ancestor without an inner function adds nothing to
                                ' InnerFunctions, but the walk has already passed through it
                                ' to reach the ancestors above.
                                If myCpLevels.Item(counter).CPInnerFunction Is Nothing Then Continue For

                                ' The InnerFunction layout is FunctionIsLocal,
                                ' FunctionItemName, FunctionName, FunctionStandardOrder,
                                ' FunctionExpression, FunctionWithExpression,
                                ' FunctionHelperExpression and then
                                ' QueryAxisFunctionParameters. The same layout is written for
                                ' the item's own function and for Rank ancestors, so a change
                                ' to one copy has to be made in all of them.
                                Dim mvarItemInnerFunction As XmlElement = QueryDocument.CreateElement("InnerFunction")
                                ' The part and CDATA variables are reused for every piece: each
                                ' line creates a fresh node, fills it and appends it before the
                                ' variable is assigned again, so no node is shared between parts.
                                Dim mvarItemInnerFunctionPart As XmlElement
                                Dim mvarItemCDATA As XmlCDataSection
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionIsLocal")
                                ' Values go into CDATA sections, so MDX text with characters
                                ' such as < or & is kept as written instead of being
                                ' entity-escaped.
                                mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpLevels.Item(counter).CPInnerFunction.FunctionIsLocal)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' Each part is one statement line: create the element, wrap the
                                ' value in CDATA, append the CDATA to the part and the part to
                                ' InnerFunction. The order of these lines is the order of the
                                ' child elements in the file.
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionItemName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpLevels.Item(counter).CPInnerFunction.FunctionItemName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpLevels.Item(counter).CPInnerFunction.FunctionName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' XmlConvert formats the order number independent of the
                                ' current culture.
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionStandardOrder") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpLevels.Item(counter).CPInnerFunction.FunctionStandardOrder)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' The three expression fields are read through a cast to
                                ' CPInnerFunction, so an inner function of another type fails
                                ' the cast here.
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpLevels.Item(counter).CPInnerFunction, CPInnerFunction).FunctionExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' The property read is WithExpression but the element is named
                                ' FunctionWithExpression, the same element name AddRowFunctions
                                ' writes for the axis functions, so both layouts agree on it.
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionWithExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpLevels.Item(counter).CPInnerFunction, CPInnerFunction).WithExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' FunctionHelperExpression is the seventh part; when a parameters
                                ' element is written it comes after this one as the last child.
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionHelperExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpLevels.Item(counter).CPInnerFunction, CPInnerFunction).FunctionHelperExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                ' Parameters are written only when the list has entries.
                                ' AddRowFunctions writes an empty QueryAxisFunctionParameters
                                ' element for an empty list, but here an empty list and a Nothing
                                ' list both leave the element out entirely.
                                If Not myCpLevels.Item(counter).CPInnerFunction.FunctionParameters Is Nothing AndAlso myCpLevels.Item(counter).CPInnerFunction.FunctionParameters.Count > 0 Then
                                    Dim mvarItemInnerFunctionSubItem As XmlElement
                                    ' Parameters are nested one QueryAxisFunctionParameter per
                                    ' entry, in the order FunctionParameters enumerates them.
                                    Dim mvarItemInnerFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                    ' The loop variable is typed CPInnerFunctionParameter, so an
                                    ' entry of another type fails the cast; the surrounding Try
                                    ' then catches it and this ancestor's function is dropped.
                                    For Each oParameter As CPInnerFunctionParameter In myCpLevels.Item(counter).CPInnerFunction.FunctionParameters
                                        ' Each parameter gets its own QueryAxisFunctionParameter
                                        ' element, filled with seven parts in a fixed order before
                                        ' it is appended to the parameters list.
                                        mvarItemInnerFunctionSubItem = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                        ' Connector and operator are stored as the enum's
                                        ' integer value, not its name. Renaming an enum member
                                        ' keeps files readable; changing its numeric value
                                        ' changes what an existing file means.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpressionConnector") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterExpressionConnector, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' ParameterExpression, ParameterValueExpression and
                                        ' ParameterMembersExpression are text and go into CDATA
                                        ' unchanged; only the connector, IsNumeric, operator and
                                        ' numeric value pass through XmlConvert.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' A True value is stored as the text true, which is what
                                        ' XmlConvert produces for a Boolean.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterIsNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterIsNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' Like the connector, the operator is cast to Integer
                                        ' first, so an operator whose enum value is 3 is stored as
                                        ' the text 3, not as its name.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterOperator") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterOperator, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' XmlConvert writes the numeric value in invariant
                                        ' form, so 1234.5 is stored as "1234.5" even where the
                                        ' current culture uses a decimal comma.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterValueNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' The value expression is written next to the numeric
                                        ' value for every parameter, whatever ParameterIsNumeric
                                        ' says, so both values are always present in the file.
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterValueExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterMembersExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterMembersExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                        ' The parameter joins the list only after all seven parts
                                        ' are in place, so the parts inside every parameter
                                        ' element follow the same order.
                                        mvarItemInnerFunctionParameters.AppendChild(mvarItemInnerFunctionSubItem)
                                    Next
                                    ' The parameters element is appended after the seven function
                                    ' parts, so it is always the last child of an InnerFunction
                                    ' that has parameters.
                                    mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionParameters)

                                End If
                                ' The ancestor's InnerFunction is appended last, after every part
                                ' and parameter has been built, so an exception caught earlier in
                                ' the block leaves nothing of that ancestor in InnerFunctions
                                ' rather than a half-built entry.
                                mvarItemInnerFunctions.AppendChild(mvarItemInnerFunction)

                            Catch ex As Exception

                            End Try

                        Next


                    End If

                End If

                ' The level's own function follows its ancestors' functions. The outer
                ' condition already requires CPInnerFunction, so the Exit Try does not fire on
                ' this path.
                Try

                    ' Exit Try jumps to the line after End Try, so InnerFunctions would still be
                    ' attached to the member, holding only the ancestors' entries.
                    If oCPLevel.CPInnerFunction Is Nothing Then Exit Try

                    ' Built in the same way as the ancestor entries and appended after them, so
                    ' when it is written it is always the last InnerFunction child.
                    Dim mvarItemInnerFunction As XmlElement = QueryDocument.CreateElement("InnerFunction")
                    Dim mvarItemInnerFunctionPart As XmlElement

                    Dim mvarItemCDATA As XmlCDataSection

                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionIsLocal")
                    ' FunctionIsLocal and FunctionStandardOrder go through XmlConvert, while the
                    ' item name and function name strings go into their CDATA sections unchanged.
                    mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oCPLevel.CPInnerFunction.FunctionIsLocal)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionItemName") : mvarItemCDATA = QueryDocument.CreateCDataSection(oCPLevel.CPInnerFunction.FunctionItemName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionName") : mvarItemCDATA = QueryDocument.CreateCDataSection(oCPLevel.CPInnerFunction.FunctionName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionStandardOrder") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oCPLevel.CPInnerFunction.FunctionStandardOrder)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCPLevel.CPInnerFunction, CPInnerFunction).FunctionExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionWithExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCPLevel.CPInnerFunction, CPInnerFunction).WithExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)

                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionHelperExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCPLevel.CPInnerFunction, CPInnerFunction).FunctionHelperExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)


                    ' As for the ancestors, a Nothing or empty parameter list writes no
                    ' QueryAxisFunctionParameters element for the level's own function.
                    If Not oCPLevel.CPInnerFunction.FunctionParameters Is Nothing AndAlso oCPLevel.CPInnerFunction.FunctionParameters.Count > 0 Then
                        Dim mvarItemInnerFunctionSubItem As XmlElement
                        Dim mvarItemInnerFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                        ' A parameter of another type fails the cast on this loop variable, and
                        ' the empty Catch below then drops the level's own function while keeping
                        ' the ancestors' entries already in InnerFunctions.
                        For Each oParameter As CPInnerFunctionParameter In oCPLevel.CPInnerFunction.FunctionParameters
                            mvarItemInnerFunctionSubItem = QueryDocument.CreateElement("QueryAxisFunctionParameter")

                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpressionConnector") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterExpressionConnector, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterIsNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterIsNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterOperator") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterOperator, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterValueNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterValueExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterMembersExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterMembersExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                            mvarItemInnerFunctionParameters.AppendChild(mvarItemInnerFunctionSubItem)
                        Next
                        mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionParameters)
                    End If
                    ' Appending last means that a caught exception anywhere above leaves the
                    ' level's own function out entirely, never half written.
                    mvarItemInnerFunctions.AppendChild(mvarItemInnerFunction)

                Catch ex As Exception

                End Try

                ' InnerFunctions comes after the attributes and is appended even when it has
                ' no children.
                mvarItemAxisMember.AppendChild(mvarItemInnerFunctions)
            Else
                ' Only a CPMember that carries an inner function takes this path; its
                ' Direction and, when set, DescendantLevel are written before the parent
                ' chain.
                If Not item.ServerObject Is Nothing AndAlso item.ServerObject.GetType Is GetType(CPMember) AndAlso Not CType(item.ServerObject, CPMember).CPInnerFunction Is Nothing Then
                    ' Here UniqueName comes from the CPMember itself; the attribute-only CPMember
                    ' path below takes it from TupleMembersUN, UniqueName or Parent.UniqueName
                    ' depending on the option.
                    mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).UniqueName)
                    ' Direction stores the CPOption name via ToString, unlike the integer
                    ' enums inside function parameters. Renaming an option therefore changes
                    ' what is written, while renumbering it does not.
                    mvarItemAxisMember.SetAttribute("Direction", CType(item.ServerObject, CPMember).CPMemberOption.ToString)

                    If Not CType(item.ServerObject, CPMember).DescendantLevel Is Nothing Then
                        ' The item's own DescendantLevel is the first child element, ahead of
                        ' the parent chain and InnerFunctions.
                        Dim mvarDescendantLevel As XmlElement = QueryDocument.CreateElement("DescendantLevel")
                        ' The item's DescendantLevel is stored as a child element holding the
                        ' level's unique name in a name attribute, not as an attribute of the
                        ' member element.
                        mvarDescendantLevel.SetAttribute("name", CType(item.ServerObject, CPMember).DescendantLevel.UniqueName)
                        mvarItemAxisMember.AppendChild(mvarDescendantLevel)
                    End If

                    ' This typed view serves three steps below: the parent walk, the Others entry
                    ' built from its Parent, and the item's own function.
                    Dim oCpMember As CPMember = CType(item.ServerObject, CPMember)
                    ' Unlike the CPLevel path, only the item's own function goes into this
                    ' InnerFunctions element; functions of Rank ancestors end up inside the
                    ' parent-member list instead.
                    Dim mvarItemInnerFunctions As XmlElement = QueryDocument.CreateElement("InnerFunctions")

                    ' Ancestors are collected nearest-first and written in reverse, so the
                    ' direct parent ends up last in the parent-member list.
                    If Not CType(item.ServerObject, CPMember).ParentCPMember Is Nothing Then

                        ' daj redosled 
                        Dim oCPMember0 As CPMember = oCpMember.ParentCPMember

                        ' The list is built fresh for each item and only holds the entries to
                        ' write, including an Others entry when one is added at the end of the
                        ' walk.
                        Dim myCpMembers As CPMembers = New CPMembers()
                        ' Nothing on an enum variable is its zero value, so with a single
                        ' ancestor this keeps the CPOption whose value is zero, and that value
                        ' decides whether Others is added.
                        Dim itemParentCPOption As CPMember.CPOption = Nothing

                        ' Trace with three ancestors P1, P2 and P3, where P3 has no parent and is
                        ' Others: pass one adds P1 and moves to P2, recording P2's option; pass
                        ' two adds P2 and moves to P3, recording Others; pass three adds P3 and
                        ' stops without an extra entry. The list P1, P2, P3 is written as P3, P2,
                        ' P1.
                        While Not oCPMember0 Is Nothing
                            ' Each ancestor is added before the cursor moves on, so the list is
                            ' ordered nearest first, with the direct parent at index 0.
                            myCpMembers.Add(oCPMember0, True)
                            If Not oCPMember0.ParentCPMember Is Nothing Then
                                ' itemParentCPOption ends up holding the option of the last
                                ' ancestor reached; the direct parent's own option is never
                                ' looked at.
                                oCPMember0 = oCPMember0.ParentCPMember : itemParentCPOption = oCPMember0.CPMemberOption
                            Else
                                ' Ending the walk and adding Others happen in the same pass, so
                                ' when the extra entry exists it is the last one added and
                                ' therefore the first one written.
                                oCPMember0 = Nothing
                                ' When the walk ends, an Others entry built from the item's
                                ' Parent is added after the root. This is skipped when the
                                ' root-most ancestor, counted from the second one up, is
                                ' already Others. Example: for a chain P1 then P2 with P2
                                ' Yearly, the list becomes P1, P2, Others and is written as
                                ' Others, P2, P1. With P2 Others it stays P1, P2 and is
                                ' written as P2, P1.
                                If Not oCpMember.ParentCPMember Is Nothing AndAlso Not itemParentCPOption = CPMember.CPOption.Others Then
                                    ' The extra entry is built from oCpMember.Parent, the
                                    ' item's own parent, not from any ancestor in the chain.
                                    Dim oCPMemberOthers As CPMember = New CPMember(oCpMember.Parent, True, True)
                                    ' The option is set after construction, so whatever option the
                                    ' constructor gives the new entry is replaced before it is
                                    ' written.
                                    oCPMemberOthers.CPMemberOption = CPMember.CPOption.Others
                                    myCpMembers.Add(oCPMemberOthers, True)
                                End If
                            End If

                        End While

                        If myCpMembers.Count > 0 Then

                            ' The element names come from the constants CP_PARENT_MEMBERS and
                            ' CP_PARENT_MEMBER, which both parent-list writers in this method use,
                            ' so changing a constant changes the layout on both paths at once.
                            Dim mvarItemParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)

                            ' Walking the list backwards writes the added Others entry first,
                            ' then the outermost ancestor, with the direct parent last.
                            For counter As Integer = myCpMembers.Count - 1 To 0 Step -1


                                ' A new parent element is made for each index; the Select below
                                ' fills it and it is appended right after the Select ends.
                                Dim mvarItemParentMember As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                ' Every parent entry carries its CPOption name as Direction;
                                ' options not listed in the Select below produce an element
                                ' with that attribute alone.
                                mvarItemParentMember.SetAttribute("Direction", myCpMembers.Item(counter).CPMemberOption.ToString)
                                Select Case myCpMembers.Item(counter).CPMemberOption

                                    Case CPMember.CPOption.Others
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' Child elements here keep their value in a name
                                        ' attribute.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MUN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MC") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)

                                    ' Yearly starts with the same MUN and MC pair as Others and
                                    ' may add the two MathBase elements after it.
                                    Case CPMember.CPOption.Yearly
                                        Dim mvarItemParentMemberSub As XmlElement
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MUN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MC") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' The base member fields are optional for Yearly and
                                        ' are left out only when Nothing; an empty string is
                                        ' still written.
                                        If Not myCpMembers.Item(counter).MathBaseMemberUniqueName Is Nothing Then
                                            ' For Yearly, MathBaseMemberUniqueName comes before
                                            ' MathBaseMemberCaption, the reverse of the order the
                                            ' Assumptions entry uses below.
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        End If
                                        If Not myCpMembers.Item(counter).MathBaseMemberCaption Is Nothing Then
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        End If
                                    ' A LevelFilter entry stores four values in the order
                                    ' LEVEL_UN, HIERARCHY_UN, LEVEL_CAPTION and
                                    ' LEVEL_WITHEXPRESSION, the first three from its
                                    ' DescendantLevel and the last from WithMemberExpression.
                                    Case CPMember.CPOption.LevelFilter
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' A LevelFilter ancestor must have a DescendantLevel
                                        ' with a Heirarchy, or these lines throw
                                        ' NullReferenceException.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("HIERARCHY_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.Heirarchy.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_CAPTION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' LEVEL_WITHEXPRESSION holds WithMemberExpression, the
                                        ' same property an ID or SupportID entry stores as
                                        ' SET_WITHEXPRESSION.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_WITHEXPRESSION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).WithMemberExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    Case CPMember.CPOption.ID, CPMember.CPOption.SupportID
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' ID and SupportID ancestors share one layout;
                                        ' HIERARCHY_UN comes from the member's Heirarchy
                                        ' rather than from a level.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleMembersUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' An ID or SupportID entry must have a non-Nothing
                                        ' Heirarchy, or this line throws NullReferenceException.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("HIERARCHY_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Heirarchy.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_CAPTION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' In a parent entry SET_WITHEXPRESSION comes from
                                        ' WithMemberExpression, while an ID item on the attribute
                                        ' path stores SET_WITHEXPRESSION from
                                        ' TupleWithMemberExpression, so the same name holds
                                        ' different properties at the two levels.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_WITHEXPRESSION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).WithMemberExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' SET_WITHEXPRESSION_STRINGS, SET_HIERARCHIES and
                                        ' SET_DIMENSIONS take the same three tuple properties that
                                        ' a Tuple item stores as TUPLE_ attributes.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleWithExpressionPack) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_HIERARCHIES") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleHierarchiesUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("SET_DIMENSIONS") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleDimensionsUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    ' An Assumptions entry writes all ten Math values as child
                                    ' elements, caption before unique name, while Tuple and
                                    ' Assumptions items store the same ten values as attributes on
                                    ' the member element.
                                    Case CPMember.CPOption.Assumptions
                                        Dim mvarItemParentMemberSub As XmlElement
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberWithExpression") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberWithExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberWithExpression") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberWithExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        ' MathOperationType and MathSolveOrder are passed to
                                        ' SetAttribute directly, with neither ToString nor
                                        ' XmlConvert, unlike Lag in the growth case.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathOperationType") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathOperationType) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathFormatStringByUser") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathFormatStringByUser) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathCaptionByUser") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathCaptionByUser) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MathSolveOrder") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathSolveOrder) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    ' This DescendantLevel element sits inside the parent
                                    ' entry, separate from the item's own DescendantLevel
                                    ' written above.
                                    Case CPMember.CPOption.MeasureDescendant
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' Only the level's unique name is kept for
                                        ' MeasureDescendant, so the entry's DescendantLevel must
                                        ' be non-Nothing or this line throws.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("DescendantLevel") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    Case CPMember.CPOption.MeasureGrowthCalculation
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' Lag is stored as text via ToString.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("Lag") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Lag.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    Case CPMember.CPOption.Pomak
                                        Dim mvarItemParentMemberSub As XmlElement
                                        ' Here a Pomak ancestor writes only MojPomak and
                                        ' MojFormat, each in an attribute named like its
                                        ' element. The parent chain of members without an
                                        ' inner function writes four more elements for Pomak.
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MojPomak") : mvarItemParentMemberSub.SetAttribute("MojPomak", myCpMembers.Item(counter).MojPomak.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        mvarItemParentMemberSub = QueryDocument.CreateElement("MojFormat") : mvarItemParentMemberSub.SetAttribute("MojFormat", myCpMembers.Item(counter).MojFormat.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                    Case CPMember.CPOption.Rank
                                        ' A Rank ancestor without an inner function produces
                                        ' just the Direction attribute.
                                        If myCpMembers.Item(counter).CPInnerFunction Is Nothing Then
                                        Else
                                            ' A Rank ancestor's function is nested inside its
                                            ' own parent-member element instead of going into
                                            ' the item's InnerFunctions.
                                            Dim mvarItemInnerFunction As XmlElement = QueryDocument.CreateElement("InnerFunction")
                                            ' This block has no Try around it: an exception while
                                            ' writing a Rank ancestor's function leaves
                                            ' AddRowMembers, so this member is never appended and
                                            ' the second save does not run.
                                            Dim mvarItemInnerFunctionPart As XmlElement

                                            Dim mvarItemCDATA As XmlCDataSection

                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionIsLocal")
                                            mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpMembers.Item(counter).CPInnerFunction.FunctionIsLocal)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionItemName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpMembers.Item(counter).CPInnerFunction.FunctionItemName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpMembers.Item(counter).CPInnerFunction.FunctionName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionStandardOrder") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpMembers.Item(counter).CPInnerFunction.FunctionStandardOrder)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).FunctionExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionWithExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).WithExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionHelperExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).FunctionHelperExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                            If Not myCpMembers.Item(counter).CPInnerFunction.FunctionParameters Is Nothing AndAlso myCpMembers.Item(counter).CPInnerFunction.FunctionParameters.Count > 0 Then
                                                Dim mvarItemInnerFunctionSubItem As XmlElement
                                                Dim mvarItemInnerFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                                For Each oParameter As CPInnerFunctionParameter In myCpMembers.Item(counter).CPInnerFunction.FunctionParameters
                                                    mvarItemInnerFunctionSubItem = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpressionConnector") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterExpressionConnector, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterIsNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterIsNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterOperator") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterOperator, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterValueNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterValueExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterMembersExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterMembersExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                    mvarItemInnerFunctionParameters.AppendChild(mvarItemInnerFunctionSubItem)
                                                Next
                                                mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionParameters)
                                            End If
                                            mvarItemParentMember.AppendChild(mvarItemInnerFunction)

                                        End If

                                End Select
                                ' Each entry is appended after its Select, so the parent elements
                                ' follow the counter from the highest index down to zero.
                                mvarItemParentMembers.AppendChild(mvarItemParentMember)

                            Next

                            ' The parent-member list is placed after DescendantLevel and
                            ' before InnerFunctions.
                            mvarItemAxisMember.AppendChild(mvarItemParentMembers)


                        End If

                    End If

                    ' This Try covers only the item's own function; with its empty Catch, a
                    ' failure here still lets the member be appended, with an InnerFunctions
                    ' element that has no child.
                    Try

                        ' The outer condition already requires CPInnerFunction, so the item's
                        ' own function is always attempted here.
                        If oCpMember.CPInnerFunction Is Nothing Then Exit Try

                        Dim mvarItemInnerFunction As XmlElement = QueryDocument.CreateElement("InnerFunction")
                        Dim mvarItemInnerFunctionPart As XmlElement

                        Dim mvarItemCDATA As XmlCDataSection

                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionIsLocal")
                        mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oCpMember.CPInnerFunction.FunctionIsLocal)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionItemName") : mvarItemCDATA = QueryDocument.CreateCDataSection(oCpMember.CPInnerFunction.FunctionItemName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionName") : mvarItemCDATA = QueryDocument.CreateCDataSection(oCpMember.CPInnerFunction.FunctionName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionStandardOrder") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oCpMember.CPInnerFunction.FunctionStandardOrder)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCpMember.CPInnerFunction, CPInnerFunction).FunctionExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionWithExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCpMember.CPInnerFunction, CPInnerFunction).WithExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionHelperExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(oCpMember.CPInnerFunction, CPInnerFunction).FunctionHelperExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                        If Not oCpMember.CPInnerFunction.FunctionParameters Is Nothing AndAlso oCpMember.CPInnerFunction.FunctionParameters.Count > 0 Then
                            Dim mvarItemInnerFunctionSubItem As XmlElement
                            Dim mvarItemInnerFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                            For Each oParameter As CPInnerFunctionParameter In oCpMember.CPInnerFunction.FunctionParameters
                                mvarItemInnerFunctionSubItem = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpressionConnector") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterExpressionConnector, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterIsNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterIsNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterOperator") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterOperator, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterValueNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterValueExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterMembersExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterMembersExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                mvarItemInnerFunctionParameters.AppendChild(mvarItemInnerFunctionSubItem)
                            Next
                            mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionParameters)
                        End If
                        ' Appended last, so a caught failure leaves InnerFunctions empty rather
                        ' than holding a partial function.
                        mvarItemInnerFunctions.AppendChild(mvarItemInnerFunction)

                    Catch ex As Exception

                    End Try

                    ' On this path InnerFunctions holds only the item's own function;
                    ' functions of Rank ancestors sit in the parent-member list.
                    mvarItemAxisMember.AppendChild(mvarItemInnerFunctions)

                Else
                    ' Members without an inner function store their option-specific data as
                    ' attributes. They are followed by the same parent-chain walk as above,
                    ' but without an InnerFunctions element.
                    If Not item.ServerObject Is Nothing AndAlso item.ServerObject.GetType Is GetType(CPMember) Then
                        ' Direction comes from DeclaredName on this path, whereas the
                        ' inner-function path above and every parent entry use ToString; a change
                        ' to either function changes what is stored for the paths that call it.
                        mvarItemAxisMember.SetAttribute("Direction", DeclaredName(CType(item.ServerObject, CPMember).CPMemberOption))

                        ' A DescendantLevel here is written before the parent list, as on the
                        ' inner-function path, and it does not depend on the option, so any
                        ' CPMember with a DescendantLevel gets this child element.
                        If Not CType(item.ServerObject, CPMember).DescendantLevel Is Nothing Then
                            Dim mvarDescendantLevel As XmlElement = QueryDocument.CreateElement("DescendantLevel")
                            mvarDescendantLevel.SetAttribute("name", CType(item.ServerObject, CPMember).DescendantLevel.UniqueName)
                            mvarItemAxisMember.AppendChild(mvarDescendantLevel)
                        End If

                        ' For Tuple, Yearly, AverageOther, UniqueOther and ID, the UniqueName
                        ' attribute is TupleMembersUN, the same value as TUPLE_UN or SET_UN.
                        ' Assumptions uses the member's own UniqueName, and every other option
                        ' uses Parent.UniqueName.
                        If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.Tuple Then
                            ' SET TUPLE ATTRIBUTES 
                            mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).TupleMembersUN)
                            ' After UniqueName a Tuple item carries sixteen attributes, six with
                            ' the TUPLE_ prefix and ten Math values, each taken straight from its
                            ' property.
                            mvarItemAxisMember.SetAttribute("TUPLE_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                            mvarItemAxisMember.SetAttribute("TUPLE_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                            mvarItemAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                            mvarItemAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                            ' TUPLE_WITHEXPRESSION takes TupleWithMemberExpression, not the
                            ' WithMemberExpression that LevelFilter and ID parent entries store.
                            mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                            mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                            mvarItemAxisMember.SetAttribute("MathBaseMemberCaption", CType(item.ServerObject, CPMember).MathBaseMemberCaption)
                            mvarItemAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(item.ServerObject, CPMember).MathBaseMemberUniqueName)
                            mvarItemAxisMember.SetAttribute("MathBaseMemberWithExpression", CType(item.ServerObject, CPMember).MathBaseMemberWithExpression)
                            mvarItemAxisMember.SetAttribute("MathAddedMemberCaption", CType(item.ServerObject, CPMember).MathAddedMemberCaption)
                            mvarItemAxisMember.SetAttribute("MathAddedMemberUniqueName", CType(item.ServerObject, CPMember).MathAddedMemberUniqueName)
                            mvarItemAxisMember.SetAttribute("MathAddedMemberWithExpression", CType(item.ServerObject, CPMember).MathAddedMemberWithExpression)
                            mvarItemAxisMember.SetAttribute("MathFormatStringByUser", CType(item.ServerObject, CPMember).MathFormatStringByUser)
                            mvarItemAxisMember.SetAttribute("MathCaptionByUser", CType(item.ServerObject, CPMember).MathCaptionByUser)
                            mvarItemAxisMember.SetAttribute("MathSolveOrder", CType(item.ServerObject, CPMember).MathSolveOrder)
                            mvarItemAxisMember.SetAttribute("MathOperationType", CType(item.ServerObject, CPMember).MathOperationType)
                        Else
                            ' Assumptions and Math (a calculated member made in a list) write the
                            ' same tuple and math attributes as Tuple; only the source of UniqueName
                            ' differs.
                            If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.Assumptions OrElse CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.CPOption_Math Then
                                ' SET ASSUMPTIONS ATTRIBUTES
                                mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).UniqueName)

                                ' Apart from UniqueName, the attributes here match the Tuple
                                ' branch one for one, so a change to the Tuple attribute set has
                                ' to be copied here as well.
                                mvarItemAxisMember.SetAttribute("TUPLE_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                                mvarItemAxisMember.SetAttribute("TUPLE_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                                mvarItemAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                                mvarItemAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                                mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                                mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                                mvarItemAxisMember.SetAttribute("MathBaseMemberCaption", CType(item.ServerObject, CPMember).MathBaseMemberCaption)
                                mvarItemAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(item.ServerObject, CPMember).MathBaseMemberUniqueName)
                                mvarItemAxisMember.SetAttribute("MathBaseMemberWithExpression", CType(item.ServerObject, CPMember).MathBaseMemberWithExpression)
                                mvarItemAxisMember.SetAttribute("MathAddedMemberCaption", CType(item.ServerObject, CPMember).MathAddedMemberCaption)
                                mvarItemAxisMember.SetAttribute("MathAddedMemberUniqueName", CType(item.ServerObject, CPMember).MathAddedMemberUniqueName)
                                mvarItemAxisMember.SetAttribute("MathAddedMemberWithExpression", CType(item.ServerObject, CPMember).MathAddedMemberWithExpression)
                                mvarItemAxisMember.SetAttribute("MathFormatStringByUser", CType(item.ServerObject, CPMember).MathFormatStringByUser)
                                mvarItemAxisMember.SetAttribute("MathCaptionByUser", CType(item.ServerObject, CPMember).MathCaptionByUser)
                                mvarItemAxisMember.SetAttribute("MathSolveOrder", CType(item.ServerObject, CPMember).MathSolveOrder)
                                mvarItemAxisMember.SetAttribute("MathOperationType", CType(item.ServerObject, CPMember).MathOperationType)
                            Else
                                ' Yearly, AverageOther and UniqueOther write only the tuple
                                ' attributes, without the Math fields.
                                If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.Yearly Then
                                    ' SET YEARLY ATTRIBUTES
                                    mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).TupleMembersUN)
                                    ' Yearly writes only the six TUPLE_ attributes, so a Yearly
                                    ' item's MathBase values are not stored on this path, although
                                    ' a Yearly parent entry can store them as child elements.
                                    mvarItemAxisMember.SetAttribute("TUPLE_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                                    mvarItemAxisMember.SetAttribute("TUPLE_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                                    mvarItemAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                                    mvarItemAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                                    mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                                    mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                                Else
                                    If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.AverageOther Then
                                        ' SET AVERAGE OTHER 
                                        mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).TupleMembersUN)
                                        ' The AverageOther and UniqueOther branches write exactly
                                        ' what the Yearly branch writes; in the file only the
                                        ' Direction attribute set earlier tells these three apart.
                                        mvarItemAxisMember.SetAttribute("TUPLE_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                                        mvarItemAxisMember.SetAttribute("TUPLE_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                                        mvarItemAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                                        mvarItemAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                                        mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                                        mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                                    Else
                                        If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.UniqueOther Then
                                            ' SET UNIQUE OTHER 
                                            mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).TupleMembersUN)
                                            mvarItemAxisMember.SetAttribute("TUPLE_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                                            mvarItemAxisMember.SetAttribute("TUPLE_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                                            mvarItemAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                                            mvarItemAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                                            mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                                            mvarItemAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                                        Else
                                            ' Only ID uses the SET_ prefix here; SupportID is
                                            ' not tested in this chain and falls through to the
                                            ' Parent.UniqueName case.
                                            If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ID Then
                                                ' SET ID ATTRIBUTES
                                                mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).TupleMembersUN)
                                                ' ID items use the SET_ prefix for the same six
                                                ' values that Tuple stores with TUPLE_, so the
                                                ' attribute names on this element depend on the
                                                ' option written as Direction.
                                                mvarItemAxisMember.SetAttribute("SET_CAPTION", CType(item.ServerObject, CPMember).TupleCaption)
                                                mvarItemAxisMember.SetAttribute("SET_UN", CType(item.ServerObject, CPMember).TupleMembersUN)
                                                mvarItemAxisMember.SetAttribute("SET_HIERARCHIES", CType(item.ServerObject, CPMember).TupleHierarchiesUN)
                                                mvarItemAxisMember.SetAttribute("SET_DIMENSIONS", CType(item.ServerObject, CPMember).TupleDimensionsUN)
                                                mvarItemAxisMember.SetAttribute("SET_WITHEXPRESSION", CType(item.ServerObject, CPMember).TupleWithMemberExpression)
                                                mvarItemAxisMember.SetAttribute("SET_WITHEXPRESSION_STRINGS", CType(item.ServerObject, CPMember).TupleWithExpressionPack)
                                            Else
                                                ' Any other option needs a non-Nothing Parent.
                                                mvarItemAxisMember.SetAttribute("UniqueName", CType(item.ServerObject, CPMember).Parent.UniqueName)
                                                ' A parallel member keeps the level it was made for (GetMember rebuilds it from these).
                                                If CType(item.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.CPOption_Parallel_Member Then
                                                    ' Only a parallel member stores these two MathBase
                                                    ' attributes on this branch; every other option that
                                                    ' reaches it stores UniqueName from Parent and
                                                    ' nothing more.
                                                    mvarItemAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(item.ServerObject, CPMember).MathBaseMemberUniqueName)
                                                    mvarItemAxisMember.SetAttribute("MathBaseMemberCaption", CType(item.ServerObject, CPMember).MathBaseMemberCaption)
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If

                        ' The same ordering and Others rule apply as for members with an inner
                        ' function. Ancestors are collected nearest-first, and an Others entry
                        ' from the item's Parent is added unless the root-most ancestor, from
                        ' the second up, is already Others. The list is then written
                        ' backwards.
                        If Not CType(item.ServerObject, CPMember).ParentCPMember Is Nothing Then
                            ' This block repeats the parent-chain code of the inner-function path
                            ' with its own locals; the two copies differ only in the Pomak case,
                            ' which writes four more elements here.
                            Dim oCpMember As CPMember = CType(item.ServerObject, CPMember)
                            ' The walk starts at the direct parent, so the item itself never
                            ' appears in its own parent list.
                            Dim oCPMember0 As CPMember = oCpMember.ParentCPMember

                            Dim myCpMembers As CPMembers = New CPMembers()
                            Dim itemParentCPOption As CPMember.CPOption = Nothing
                            ' Trace with a single ancestor P1: pass one adds P1, finds no parent
                            ' and tests the starting value of itemParentCPOption, so Others is
                            ' added unless the CPOption whose value is zero is Others; the list
                            ' P1, Others is then written as Others, P1.
                            While Not oCPMember0 Is Nothing
                                myCpMembers.Add(oCPMember0, True)
                                If Not oCPMember0.ParentCPMember Is Nothing Then
                                    oCPMember0 = oCPMember0.ParentCPMember : itemParentCPOption = oCPMember0.CPMemberOption
                                Else
                                    oCPMember0 = Nothing
                                    ' The first half of this test is already true, because the
                                    ' block is only entered when ParentCPMember is non-Nothing, so
                                    ' only the option test decides whether Others is added.
                                    If Not oCpMember.ParentCPMember Is Nothing AndAlso Not itemParentCPOption = CPMember.CPOption.Others Then
                                        ' This is the only entry in the list not taken from the
                                        ' ParentCPMember chain; it wraps the item's own Parent.
                                        Dim oCPMemberOthers As CPMember = New CPMember(oCpMember.Parent, True, True)
                                        oCPMemberOthers.CPMemberOption = CPMember.CPOption.Others
                                        myCpMembers.Add(oCPMemberOthers, True)
                                    End If
                                End If

                            End While

                            If myCpMembers.Count > 0 Then


                                Dim mvarItemParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)


                                ' Counting down writes the last-added entry first: with the list
                                ' holding P1, P2 and Others the counter runs 2, 1, 0 and the
                                ' elements come out as Others, P2, P1.
                                For counter As Integer = myCpMembers.Count - 1 To 0 Step -1

                                    Dim mvarItemParentMember As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                    ' Parent entries use ToString for Direction even on this path,
                                    ' while the item's own Direction above came from DeclaredName.
                                    mvarItemParentMember.SetAttribute("Direction", myCpMembers.Item(counter).CPMemberOption.ToString)
                                    Select Case myCpMembers.Item(counter).CPMemberOption

                                        Case CPMember.CPOption.Others
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MUN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MC") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)

                                        Case CPMember.CPOption.Yearly
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MUN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MC") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            If Not myCpMembers.Item(counter).MathBaseMemberUniqueName Is Nothing Then
                                                mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            End If
                                            If Not myCpMembers.Item(counter).MathBaseMemberCaption Is Nothing Then
                                                mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            End If
                                        Case CPMember.CPOption.LevelFilter
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("HIERARCHY_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.Heirarchy.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_CAPTION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.Caption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("LEVEL_WITHEXPRESSION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).WithMemberExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.ID, CPMember.CPOption.SupportID
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleMembersUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("HIERARCHY_UN") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Heirarchy.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_CAPTION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_WITHEXPRESSION") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).WithMemberExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleWithExpressionPack) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_HIERARCHIES") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleHierarchiesUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("SET_DIMENSIONS") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).TupleDimensionsUN) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.Assumptions
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathBaseMemberWithExpression") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathBaseMemberWithExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberCaption") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberCaption) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberUniqueName") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberUniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathAddedMemberWithExpression") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathAddedMemberWithExpression) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathOperationType") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathOperationType) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathFormatStringByUser") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathFormatStringByUser) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathCaptionByUser") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathCaptionByUser) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MathSolveOrder") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).MathSolveOrder) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.MeasureDescendant
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("DescendantLevel") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).DescendantLevel.UniqueName) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.MeasureGrowthCalculation
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("Lag") : mvarItemParentMemberSub.SetAttribute("name", myCpMembers.Item(counter).Lag.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.Pomak
                                            Dim mvarItemParentMemberSub As XmlElement
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MojPomak") : mvarItemParentMemberSub.SetAttribute("MojPomak", myCpMembers.Item(counter).MojPomak.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MojFormat") : mvarItemParentMemberSub.SetAttribute("MojFormat", myCpMembers.Item(counter).MojFormat.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            ' For Pomak this writer also stores the parent's
                                            ' level and member names and the entry's UniqueName
                                            ' and Caption. Parent, Parent.Level and these
                                            ' strings must all be non-Nothing, since ToString is
                                            ' called on each.
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("LevelUN") : mvarItemParentMemberSub.SetAttribute("LevelUN", myCpMembers.Item(counter).Parent.Level.UniqueName.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            ' MemberUN holds the entry's Parent's unique name and
                                            ' UN the entry's own unique name, so a Pomak entry on
                                            ' this path records both.
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("MemberUN") : mvarItemParentMemberSub.SetAttribute("MemberUN", myCpMembers.Item(counter).Parent.UniqueName.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("UN") : mvarItemParentMemberSub.SetAttribute("UN", myCpMembers.Item(counter).UniqueName.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                            ' Caption is the entry's own caption, so a Pomak entry
                                            ' here holds MojPomak, MojFormat, LevelUN, MemberUN,
                                            ' UN and Caption, in that order.
                                            mvarItemParentMemberSub = QueryDocument.CreateElement("Caption") : mvarItemParentMemberSub.SetAttribute("Caption", myCpMembers.Item(counter).Caption.ToString) : mvarItemParentMember.AppendChild(mvarItemParentMemberSub)
                                        Case CPMember.CPOption.Rank
                                            If myCpMembers.Item(counter).CPInnerFunction Is Nothing Then
                                            Else
                                                ' A Rank entry is written exactly as on the
                                                ' inner-function path, and here too no Try surrounds
                                                ' it, so an exception leaves the method before this
                                                ' member is appended and before the second save.
                                                Dim mvarItemInnerFunction As XmlElement = QueryDocument.CreateElement("InnerFunction")
                                                Dim mvarItemInnerFunctionPart As XmlElement

                                                Dim mvarItemCDATA As XmlCDataSection

                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionIsLocal")
                                                mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpMembers.Item(counter).CPInnerFunction.FunctionIsLocal)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionItemName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpMembers.Item(counter).CPInnerFunction.FunctionItemName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionName") : mvarItemCDATA = QueryDocument.CreateCDataSection(myCpMembers.Item(counter).CPInnerFunction.FunctionName) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionStandardOrder") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(myCpMembers.Item(counter).CPInnerFunction.FunctionStandardOrder)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).FunctionExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionWithExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).WithExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                mvarItemInnerFunctionPart = QueryDocument.CreateElement("FunctionHelperExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(CType(myCpMembers.Item(counter).CPInnerFunction, CPInnerFunction).FunctionHelperExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionPart)
                                                If Not myCpMembers.Item(counter).CPInnerFunction.FunctionParameters Is Nothing AndAlso myCpMembers.Item(counter).CPInnerFunction.FunctionParameters.Count > 0 Then
                                                    Dim mvarItemInnerFunctionSubItem As XmlElement
                                                    Dim mvarItemInnerFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                                    For Each oParameter As CPInnerFunctionParameter In myCpMembers.Item(counter).CPInnerFunction.FunctionParameters
                                                        mvarItemInnerFunctionSubItem = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpressionConnector") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterExpressionConnector, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterIsNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterIsNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterOperator") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(CType(oParameter.ParameterOperator, Integer))) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueNumeric") : mvarItemCDATA = QueryDocument.CreateCDataSection(XmlConvert.ToString(oParameter.ParameterValueNumeric)) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterValueExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterValueExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionPart = QueryDocument.CreateElement("ParameterMembersExpression") : mvarItemCDATA = QueryDocument.CreateCDataSection(oParameter.ParameterMembersExpression) : mvarItemInnerFunctionPart.AppendChild(mvarItemCDATA) : mvarItemInnerFunctionSubItem.AppendChild(mvarItemInnerFunctionPart)
                                                        mvarItemInnerFunctionParameters.AppendChild(mvarItemInnerFunctionSubItem)
                                                    Next
                                                    mvarItemInnerFunction.AppendChild(mvarItemInnerFunctionParameters)
                                                End If
                                                mvarItemParentMember.AppendChild(mvarItemInnerFunction)

                                            End If

                                    End Select
                                    mvarItemParentMembers.AppendChild(mvarItemParentMember)
                                Next

                                ' No InnerFunctions element is written for members without an
                                ' inner function.
                                mvarItemAxisMember.AppendChild(mvarItemParentMembers)
                            End If


                        End If

                    Else
                        ' Plain members, levels without an inner function, sets and
                        ' hierarchies are identified by item.UniqueName alone.
                        mvarItemAxisMember.SetAttribute("UniqueName", item.UniqueName)
                    End If

                End If


            End If

            ' sred time members 
            PrepareTimeMembers(item, mvarItemAxisMember)

            ' PrepareTimeMembers gets the element before it is attached, so anything it adds
            ' is in place when the member joins the list.
            mvarItemAxisMembers.AppendChild(mvarItemAxisMember)

        Next

        ' This second save writes the filled list over the cleared one saved earlier; when
        ' items exist the file is written twice per call.
        QueryDocument.Save(ItemFile)

        ' Every Return in this Sub ends it without a value; callers see the outcome only through
        ' mvarRowParserObjects and the file written to ItemFile.
        Return


    End Sub
End Class
