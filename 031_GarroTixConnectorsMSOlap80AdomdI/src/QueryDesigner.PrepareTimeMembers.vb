' Turns the calculated time member behind one parser object into XML. It writes attributes and
' child elements onto an element the caller has already built, uses the class's QueryDocument to
' create every new node, and uses the class's Cube to decide whether the member's dimension counts
' as time. Control branches once on the parser object's type. Child writes a CPMember's option and
' its option-specific values, PeriodToDate writes a TimeMember's periods, names and base element,
' and Range writes a RangeMember's parallel periods. Child and PeriodToDate then walk
' ParentCPMember links from the base element into a temporary list and write it backwards, one
' step element per entry. The caller's element must belong to QueryDocument, because
' XmlNode.AppendChild rejects a node created by another document.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Licensing
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.UI.Connectors.MSOlap80.AdomdInterop
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.Server.ILocalization


#Region "LastResult - New implementation "
#Region "Member Prepare"

    ''' <summary>
    ''' Adds the saved form of a calculated time member to MyParent, the XML element already
    ''' created for this parser object. Only Child, PeriodToDate and Range objects on a time
    ''' dimension write anything, and only when ServerObject is exactly the expected class.
    ''' Neither argument is reassigned despite ByRef.
    ''' </summary>
    Private Sub PrepareTimeMembers(ByRef MyParserObject As ParserObject, ByRef MyParent As XmlElement)
        ' The branches reuse this one variable for most elements they create, and its last value
        ' decides where the Child and PeriodToDate chains end up. Adding, removing or reordering
        ' an element before a chain therefore moves the chain to a different parent in the saved
        ' XML.
        Dim MyElement As XmlElement = Nothing
        ' Checked before anything is written, so an object on a non-time dimension leaves
        ' MyParent without even a Direction attribute.
        If Not Me.Cube.GetDimensionFromString(MyParserObject.DimensionUniqueName).IsTimeDimension Then
            ' The lookup result above is read without a Nothing test. DimensionUniqueName must
            ' therefore name a dimension the Cube can resolve, or the method throws before writing
            ' anything.
            Exit Sub
        End If

        ' Any other ObjectType writes nothing.
        Select Case MyParserObject.ObjectType
            ' Child objects carry a CPMember whose option decides what follows the Direction
            ' attribute. The Addition and Change tests below are separate If blocks rather than
            ' one Select. Because CPMemberOption holds a single value, at most one of them writes,
            ' and DescendantLevel and the chain are independent of both.
            Case ParserObjectEnum.Child
                ' Without a server object the branch writes nothing, not even Direction.
                If Not (MyParserObject.ServerObject Is Nothing) Then
                    ' GetType Is compares the exact runtime type, so an instance of a class
                    ' derived from CPMember is skipped here without any output.
                    If MyParserObject.ServerObject.GetType Is GetType(CPMember) Then
                        ' The exact type test just above makes this conversion succeed every time
                        ' it is reached.
                        Dim MyCPMember = CType(MyParserObject.ServerObject, CPMember)
                        ' Stored as the CPOption member name, not its number, so saved
                        ' documents depend on those names staying the same.
                        MyParent.SetAttribute("Direction", MyCPMember.CPMemberOption.ToString)
                        ' DescendantLevel is written for any option whenever a level is set, not
                        ' only for descendant members. It always lands before the Addition or
                        ' Change elements. If it is the only element created, the chain is nested
                        ' inside it.
                        If Not (MyCPMember.DescendantLevel Is Nothing) Then
                            MyElement = QueryDocument.CreateElement("DescendantLevel")
                            ' Only the level's unique name is stored. A reader has to look the
                            ' level up again to rebuild the object.
                            MyElement.SetAttribute("name", MyCPMember.DescendantLevel.UniqueName)
                            MyParent.AppendChild(MyElement)
                        End If

                        ' Additions keep their own unique name and caption under MUN and MC,
                        ' the same element names the chain steps below use. The math base
                        ' elements are written only when set.
                        If MyCPMember.CPMemberOption = CPMember.CPOption.MCPAddition Then
                            ' Caption is passed to SetAttribute without ToString here, whereas the
                            ' Change block below calls ToString on its caption. Only the Change
                            ' path therefore requires a non-Nothing Caption.
                            MyElement = QueryDocument.CreateElement("MUN")
                            MyElement.SetAttribute("name", MyCPMember.UniqueName)
                            MyParent.AppendChild(MyElement)
                            MyElement = QueryDocument.CreateElement("MC")
                            MyElement.SetAttribute("name", MyCPMember.Caption)
                            MyParent.AppendChild(MyElement)

                            ' The two math base tests are independent, so a saved Addition can
                            ' have the unique name without the caption or the reverse. A reader
                            ' must not assume they come as a pair.
                            If Not (MyCPMember.MathBaseMemberUniqueName Is Nothing) Then
                                MyElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                MyElement.SetAttribute("name", MyCPMember.MathBaseMemberUniqueName)
                                MyParent.AppendChild(MyElement)
                            End If
                            ' Whichever math base element is created last becomes MyElement. When
                            ' no DescendantLevel, Change or later element follows, the chain is
                            ' nested inside it.
                            If Not (MyCPMember.MathBaseMemberCaption Is Nothing) Then
                                MyElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                MyElement.SetAttribute("name", MyCPMember.MathBaseMemberCaption)
                                MyParent.AppendChild(MyElement)
                            End If
                        End If

                        ' Change members store the lag and their own caption under
                        ' LastPeriodsCaption. The parent's caption and unique name are added
                        ' only when a parent member exists.
                        If MyCPMember.CPMemberOption = CPMember.CPOption.MCPChange Then
                            ' Lag is turned into text with ToString rather than XmlConvert, unlike
                            ' the numeric values in the InnerFunction blocks further down.
                            MyElement = QueryDocument.CreateElement("Lag")
                            MyElement.SetAttribute("name", MyCPMember.Lag.ToString)
                            MyParent.AppendChild(MyElement)
                            MyElement = QueryDocument.CreateElement("LastPeriodsCaption")
                            ' ToString is called on Caption, so a Change member must have a
                            ' caption. A Nothing caption stops the method here with an exception,
                            ' before the parent elements and the chain are written.
                            MyElement.SetAttribute("name", MyCPMember.Caption.ToString)
                            MyParent.AppendChild(MyElement)

                            ' Only the Parent reference is tested. Its Caption and UniqueName are
                            ' read with ToString, so a parent that exists must have both set. When
                            ' a parent exists, ParentUN is the last element created and the chain,
                            ' if any, is nested under it.
                            If Not (MyCPMember.Parent Is Nothing) Then
                                MyElement = QueryDocument.CreateElement("ParentCaption")
                                MyElement.SetAttribute("name", MyCPMember.Parent.Caption.ToString)
                                MyParent.AppendChild(MyElement)
                                MyElement = QueryDocument.CreateElement("ParentUN")
                                MyElement.SetAttribute("name", MyCPMember.Parent.UniqueName.ToString)
                                MyParent.AppendChild(MyElement)
                            End If
                        End If

                        ' Collects the navigation chain behind this member: the base element
                        ' first, then each ParentCPMember up the chain. The member where the
                        ' chain stops contributes an extra MCPPrev step built from its Parent,
                        ' so the saved chain starts from a real member. Example: base B whose
                        ' ParentCPMember is A, with A having no ParentCPMember but Parent P,
                        ' gives the list B, A, Prev(P).
                        If Not (MyCPMember.MCPBaseElement Is Nothing) Then
                            ' The base element is the member this calculated member was built
                            ' from. The walk below starts at it and climbs through ParentCPMember
                            ' links.
                            Dim MCPBaseElement As CPMember = MyCPMember.MCPBaseElement
                            Dim ParentMyCPMember As CPMember = MCPBaseElement.ParentCPMember
                            ' A new list is built on every call, so steps gathered for one member
                            ' never appear in another member's chain.
                            Dim tmpCPMembers As New CPMembers
                            ' The base element goes in first. It is also the step written last, at
                            ' the bottom of the saved chain.
                            tmpCPMembers.Add(MCPBaseElement, True)
                            ' With no ParentCPMember at all, the start step comes straight
                            ' from the base element's Parent.
                            If ParentMyCPMember Is Nothing Then
                                ' Example: base B with no ParentCPMember and Parent P gives the
                                ' list B, Prev(P), which is written as Prev(P), B. Unlike the
                                ' chain-end case inside the loop, this path does not test Parent
                                ' before wrapping it.
                                Dim mpCPMember As New CPMember(MCPBaseElement.Parent, True, True)
                                ' The option is set after construction, so the step writer below
                                ' takes the MCPPrev case for this wrapper. It stores the wrapper's
                                ' UniqueName and Caption under MUN and MC.
                                mpCPMember.CPMemberOption = CPMember.CPOption.MCPPrev
                                tmpCPMembers.Add(mpCPMember, True)
                            End If
                            ' Each pass adds the current ancestor and moves one link up, stopping
                            ' at the first member whose ParentCPMember is Nothing. ParentCPMember
                            ' links must not form a cycle, since nothing records visited members
                            ' and the walk would not end.
                            Do While Not ParentMyCPMember Is Nothing
                                tmpCPMembers.Add(ParentMyCPMember, True)
                                ' Holds the member just added before the variable moves up. When
                                ' the chain ends, this still names the outermost member, whose
                                ' Parent becomes the start step.
                                Dim FirstBaseMyCPMember As CPMember = ParentMyCPMember
                                If Not ParentMyCPMember.ParentCPMember Is Nothing Then
                                    ParentMyCPMember = ParentMyCPMember.ParentCPMember
                                Else
                                    ' The Exit Do below ends the loop straight away, so this
                                    ' cleared value is never read by the loop test.
                                    ParentMyCPMember = Nothing
                                    ' A chain end without a Parent gets no start step, and the
                                    ' saved chain then begins at that member.
                                    If Not (FirstBaseMyCPMember.Parent Is Nothing) Then
                                        Dim prevCPMember As New CPMember(FirstBaseMyCPMember.Parent, True, True)
                                        prevCPMember.CPMemberOption = CPMember.CPOption.MCPPrev
                                        tmpCPMembers.Add(prevCPMember, True)
                                    End If
                                    Exit Do
                                End If
                            Loop
                            If tmpCPMembers.Count > 0 Then
                                ' One wrapper holds the whole chain. Its name and the name of each
                                ' step come from the class constants CP_PARENT_MEMBERS and
                                ' CP_PARENT_MEMBER, and whatever reads the document has to use the
                                ' same names.
                                Dim CPParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                                ' Written in reverse, so the document lists the start step
                                ' first and the base element last. For the example above the
                                ' order is Prev(P), A, B.
                                For i As Integer = tmpCPMembers.Count - 1 To 0 Step -1

                                    ' Each step element is filled first and appended to the
                                    ' wrapper only at the end of this loop body. Steps therefore
                                    ' appear in the document in loop order, outermost first.
                                    Dim CP_ParentMember As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                    ' Each step records its option name, and the child
                                    ' elements that follow depend on it. Options without a
                                    ' Case below are saved with only this attribute.
                                    CP_ParentMember.SetAttribute("Direction", tmpCPMembers.Item(i).CPMemberOption.ToString)
                                    ' This step writer matches the one in the PeriodToDate
                                    ' branch, except that it has no RelatedTuple case. A
                                    ' format change has to be made in both.
                                    Select Case tmpCPMembers.Item(i).CPMemberOption
                                        ' Prev steps and Addition steps both use MUN and MC. The
                                        ' Direction attribute set above is what tells a reader
                                        ' which of the two it is looking at.
                                        Case CPMember.CPOption.MCPPrev
                                            Dim MUNUniQueName As XmlElement = QueryDocument.CreateElement("MUN")
                                            MUNUniQueName.SetAttribute("name", tmpCPMembers.Item(i).UniqueName)
                                            CP_ParentMember.AppendChild(MUNUniQueName)
                                            Dim MUNCaption As XmlElement = QueryDocument.CreateElement("MC")
                                            MUNCaption.SetAttribute("name", tmpCPMembers.Item(i).Caption)
                                            CP_ParentMember.AppendChild(MUNCaption)
                                        ' Same element layout as the top-level Addition block.
                                        ' Here the elements go inside the step rather than onto
                                        ' MyParent, and the two math base tests are again
                                        ' independent.
                                        Case CPMember.CPOption.MCPAddition
                                            Dim MUNUniQueName As XmlElement = QueryDocument.CreateElement("MUN")
                                            MUNUniQueName.SetAttribute("name", tmpCPMembers.Item(i).UniqueName)
                                            CP_ParentMember.AppendChild(MUNUniQueName)
                                            Dim MUNCaption As XmlElement = QueryDocument.CreateElement("MC")
                                            MUNCaption.SetAttribute("name", tmpCPMembers.Item(i).Caption)
                                            CP_ParentMember.AppendChild(MUNCaption)
                                            If Not (tmpCPMembers.Item(i).MathBaseMemberUniqueName Is Nothing) Then
                                                Dim MathBaseMemberUniqueName As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                                MathBaseMemberUniqueName.SetAttribute("name", tmpCPMembers.Item(i).MathBaseMemberUniqueName)
                                                CP_ParentMember.AppendChild(MathBaseMemberUniqueName)
                                            End If
                                            If Not (tmpCPMembers.Item(i).MathBaseMemberCaption Is Nothing) Then
                                                Dim MathBaseMemberCaption As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                                MathBaseMemberCaption.SetAttribute("name", tmpCPMembers.Item(i).MathBaseMemberCaption)
                                                CP_ParentMember.AppendChild(MathBaseMemberCaption)
                                            End If
                                        ' Only the level's unique name is saved for a descendants
                                        ' step, as in the top-level DescendantLevel element.
                                        Case CPMember.CPOption.MCPDescendants
                                            Dim DescendantsAttributeLevel As XmlElement = QueryDocument.CreateElement("DescendantLevel")
                                            ' An MCPDescendants step must have DescendantLevel
                                            ' set; otherwise this dereference throws out of the
                                            ' method.
                                            DescendantsAttributeLevel.SetAttribute("name", tmpCPMembers.Item(i).DescendantLevel.UniqueName)
                                            CP_ParentMember.AppendChild(DescendantsAttributeLevel)
                                        ' A Change step in the chain stores only its Lag. Unlike
                                        ' the top-level Change block, it writes no
                                        ' LastPeriodsCaption, ParentCaption or ParentUN.
                                        Case CPMember.CPOption.MCPChange
                                            Dim xLag As XmlElement = QueryDocument.CreateElement("Lag")
                                            xLag.SetAttribute("name", tmpCPMembers.Item(i).Lag.ToString)
                                            CP_ParentMember.AppendChild(xLag)
                                        ' Marked steps write five elements, each carrying its
                                        ' value in an attribute of the same name.
                                        Case CPMember.CPOption.MCPMarked
                                            ' Marked steps store each value in an attribute
                                            ' named like its element rather than in name. The
                                            ' step's Parent and that parent's Level must be set,
                                            ' or the dereferences below throw.
                                            Dim xvalue As XmlElement = QueryDocument.CreateElement("MojPomak")
                                            ' MojPomak and MojFormat are converted with ToString,
                                            ' so their text depends on how those values format
                                            ' themselves.
                                            xvalue.SetAttribute("MojPomak", tmpCPMembers.Item(i).MojPomak.ToString)
                                            CP_ParentMember.AppendChild(xvalue)
                                            Dim xMojFormat As XmlElement = QueryDocument.CreateElement("MojFormat")
                                            xMojFormat.SetAttribute("MojFormat", tmpCPMembers.Item(i).MojFormat.ToString)
                                            CP_ParentMember.AppendChild(xMojFormat)
                                            Dim xLevelUN As XmlElement = QueryDocument.CreateElement("LevelUN")
                                            ' LevelUN and MemberUN both come from the step's
                                            ' Parent, not from the step itself. Caption below
                                            ' comes from the step.
                                            xLevelUN.SetAttribute("LevelUN", tmpCPMembers.Item(i).Parent.Level.UniqueName.ToString)
                                            CP_ParentMember.AppendChild(xLevelUN)
                                            Dim xMemberUN As XmlElement = QueryDocument.CreateElement("MemberUN")
                                            xMemberUN.SetAttribute("MemberUN", tmpCPMembers.Item(i).Parent.UniqueName.ToString)
                                            CP_ParentMember.AppendChild(xMemberUN)
                                            Dim xCaption As XmlElement = QueryDocument.CreateElement("Caption")
                                            ' ToString is called on the step's Caption, so a
                                            ' Marked step without a caption throws here and the
                                            ' rest of the chain is not written.
                                            xCaption.SetAttribute("Caption", tmpCPMembers.Item(i).Caption.ToString)
                                            CP_ParentMember.AppendChild(xCaption)
                                        ' Inner function steps save the function's definition,
                                        ' with its parameters, as CDATA children of one
                                        ' InnerFunction element.
                                        Case CPMember.CPOption.MCPInnerFunction
                                            ' Without a CPInnerFunction the step is saved with
                                            ' only its Direction.
                                            If tmpCPMembers.Item(i).CPInnerFunction Is Nothing Then
                                                ' Exit Select leaves only this Case. The step
                                                ' element is still appended to the wrapper at the
                                                ' end of the loop body, carrying just its Direction.
                                                Exit Select
                                            End If
                                            Dim MyInnerFunction = tmpCPMembers.Item(i).CPInnerFunction
                                            ' Text values go into CDATA sections, so expressions
                                            ' keep characters such as < and & without escaping.
                                            Dim CPInnerFunctionQPE As XmlElement = QueryDocument.CreateElement("InnerFunction")
                                            ' Both variables are reassigned for every child. Each
                                            ' CreateElement and CreateCDataSection call returns a
                                            ' new node, and a node already appended stays where it
                                            ' was.
                                            Dim Cdata As XmlCDataSection
                                            Dim CdataElement As XmlElement

                                            ' The seven function children are always written in
                                            ' this order, each holding a single CDATA section,
                                            ' whatever their values.
                                            CdataElement = QueryDocument.CreateElement("FunctionIsLocal")
                                            ' XmlConvert gives culture-independent text, such as
                                            ' lowercase true or false for a Boolean, so the
                                            ' document reads the same under any locale.
                                            Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionIsLocal))
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionItemName")
                                            ' Text values go into CDATA exactly as they are, with
                                            ' no XmlConvert step. Only Boolean and numeric fields
                                            ' are converted.
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionItemName)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionName")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionName)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionStandardOrder")
                                            Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionStandardOrder))
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionExpression")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionWithExpression")
                                            ' The element name differs from the property it holds:
                                            ' FunctionWithExpression stores the function's
                                            ' WithExpression value.
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.WithExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionHelperExpression")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionHelperExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            ' The InnerFunction element is added to the step
                                            ' after this block, with or without parameters. The
                                            ' parameter list is written only when at least one
                                            ' parameter exists.
                                            If Not (MyInnerFunction.FunctionParameters Is Nothing) AndAlso MyInnerFunction.FunctionParameters.Count > 0 Then
                                                Dim CPQueryAxisFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                                ' One QueryAxisFunctionParameter is written per
                                                ' entry, in the order FunctionParameters enumerates
                                                ' them, and each has seven CDATA children in a fixed
                                                ' order.
                                                For Each MyCPInnerFunctionParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunctionParameter In MyInnerFunction.FunctionParameters
                                                    Dim CPQueryAxisFunctionParameter As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                    ' CdataElement is reused from the function fields
                                                    ' above. Those nodes are already attached to
                                                    ' InnerFunction, so the new value only moves the
                                                    ' variable on.
                                                    CdataElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                                    ' Enums are stored as their integer values, not
                                                    ' their names. Renumbering
                                                    ' ParameterExpressionConnector members therefore
                                                    ' changes the meaning of already saved queries.
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyCPInnerFunctionParameter.ParameterExpressionConnector)))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                                    ' Boolean and numeric parameter values go through
                                                    ' XmlConvert, so decimal separators and true/false
                                                    ' do not depend on the current culture.
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyCPInnerFunctionParameter.ParameterIsNumeric))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterOperator")
                                                    ' Stored as an integer like the connector above, so
                                                    ' ParameterOperator values must keep their numbers.
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyCPInnerFunctionParameter.ParameterOperator)))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                                    ' If ParameterValueNumeric is a Double, a value of
                                                    ' 1.5 is saved as 1.5 even under a culture that
                                                    ' writes 1,5, because XmlConvert ignores the current
                                                    ' culture.
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyCPInnerFunctionParameter.ParameterValueNumeric))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterValueExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterValueExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterMembersExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    ' Each parameter element is added to the list only
                                                    ' after all seven of its children are set. The list
                                                    ' itself joins InnerFunction only after the last
                                                    ' parameter.
                                                    CPQueryAxisFunctionParameters.AppendChild(CPQueryAxisFunctionParameter)
                                                Next
                                                CPInnerFunctionQPE.AppendChild(CPQueryAxisFunctionParameters)
                                            End If
                                            ' InnerFunction is attached after it has been filled.
                                            ' The step therefore receives the complete subtree in
                                            ' a single append.
                                            CP_ParentMember.AppendChild(CPInnerFunctionQPE)
                                    End Select

                                    ' The finished step joins the wrapper here, after every Case
                                    ' has run or Exit Select has skipped the rest.
                                    CPParentMembers.AppendChild(CP_ParentMember)
                                Next
                                ' The chain is nested inside MyElement, which is the element
                                ' created last above (DescendantLevel, MathBaseMemberCaption,
                                ' ParentUN and so on), not directly under MyParent. If none of
                                ' those was created, MyElement is still Nothing and the chain
                                ' is placed directly under MyParent.
                                Try
                                    If MyElement Is Nothing Then
                                        MyParent.AppendChild(CPParentMembers)
                                    Else
                                        MyElement.AppendChild(CPParentMembers)
                                    End If
                                Catch ex As Exception
                                    ' A failed append shows a modal message box. The method then
                                    ' returns normally, so the caller gets no exception and the
                                    ' chain is missing from the saved document.
                                    MessageBox.Show("Prepare Time Members. QDesigenr6670", "CubePlayer", MessageBoxButtons.OK)
                                End Try
                            End If
                        End If
                    End If
                End If
            ' Period-to-date members write DefaultAction as Direction, then optional parallel
            ' periods and period-to-date levels, then caption, unique name and the base
            ' element chain.
            Case ParserObjectEnum.PeriodToDate
                ' Without a server object the branch writes nothing at all, not even Direction.
                If Not (MyParserObject.ServerObject Is Nothing) Then
                    ' Exact type match again, so subclasses of TimeMember write nothing.
                    If MyParserObject.ServerObject.GetType Is GetType(TimeMember) Then
                        ' The exact type test just above makes this conversion succeed every time
                        ' it is reached.
                        Dim MyTimeMember As TimeMember = CType(MyParserObject.ServerObject, TimeMember)
                        ' Direction here holds DefaultAction's text, while the Child branch fills
                        ' the same attribute from CPMemberOption. A reader must interpret
                        ' Direction according to the object type.
                        MyParent.SetAttribute("Direction", MyTimeMember.DefaultAction.ToString)
                        ' CPParallelPeriods and, below, CPPeriodsToDates are read without a
                        ' Nothing test. A TimeMember must therefore carry both collections, even
                        ' when they are empty.
                        If MyTimeMember.CPParallelPeriods.Count > 0 Then
                            MyElement = QueryDocument.CreateElement("ParallelPeriods")
                            ' The parallel-period group carries the default aggregate name and
                            ' caption. Each period keeps its level, lag, option name and name,
                            ' and every period must have a Level.
                            MyElement.SetAttribute("name", MyTimeMember.DefaultAggregateName)
                            MyElement.SetAttribute("caption", MyTimeMember.DefaultAggregateCaption)
                            For Each CPParallelPeriod As CPParallelPeriod In MyTimeMember.CPParallelPeriods
                                Dim ParallelPeriod As XmlElement = QueryDocument.CreateElement("ParallelPeriod")
                                ParallelPeriod.SetAttribute("LevelUniqueName", CPParallelPeriod.Level.UniqueName)
                                ' Lag uses ToString, like the Lag elements in the Child branch,
                                ' and type stores the parallel-period option's name rather than
                                ' its number.
                                ParallelPeriod.SetAttribute("Lag", CPParallelPeriod.Lag.ToString)
                                ParallelPeriod.SetAttribute("type", CPParallelPeriod.CPParallelPeriodOption.ToString)
                                ParallelPeriod.SetAttribute("name", CPParallelPeriod.Name)
                                MyElement.AppendChild(ParallelPeriod)
                            Next
                            ' The group is attached only after every period is added. With no
                            ' parallel periods the group element is not written at all.
                            MyParent.AppendChild(MyElement)
                        End If
                        ' Only the level of each period-to-date entry is saved.
                        If MyTimeMember.CPPeriodsToDates.Count > 0 Then
                            ' MyElement now points to this group, but the PTDCaption and PTDUN
                            ' elements below replace it again, so this group never holds the
                            ' chain.
                            MyElement = QueryDocument.CreateElement("PeriodsToDates")
                            For Each PeriodsToDate As CPPeriodsToDate In MyTimeMember.CPPeriodsToDates
                                Dim PeriodToDate As XmlElement = QueryDocument.CreateElement("PeriodsToDate")
                                ' Each period-to-date entry must have a Level, since its unique
                                ' name is read without a Nothing test.
                                PeriodToDate.SetAttribute("LevelUniqueName", PeriodsToDate.Level.UniqueName)
                                MyElement.AppendChild(PeriodToDate)
                            Next
                            MyParent.AppendChild(MyElement)
                        End If

                        ' Caption and unique name are written for every TimeMember, whether or
                        ' not any periods were added.
                        MyElement = QueryDocument.CreateElement("PTDCaption")
                        ' ToString is called on Caption and, below, on UniqueName, so a TimeMember
                        ' must have both set or the method throws here.
                        MyElement.SetAttribute("name", MyTimeMember.Caption.ToString)
                        MyParent.AppendChild(MyElement)
                        MyElement = QueryDocument.CreateElement("PTDUN")
                        MyElement.SetAttribute("name", MyTimeMember.UniqueName.ToString)
                        MyParent.AppendChild(MyElement)

                        ' The base element's caption and unique name are stored as
                        ' ParentCaption and ParentUN, the same element names a Change member
                        ' uses for its parent.
                        If Not (MyTimeMember.MCPBaseElement Is Nothing) Then
                            ' The base element's Caption and UniqueName are also read with
                            ' ToString, so both must be set whenever a base element exists.
                            MyElement = QueryDocument.CreateElement("ParentCaption")
                            MyElement.SetAttribute("name", MyTimeMember.MCPBaseElement.Caption.ToString)
                            MyParent.AppendChild(MyElement)
                            MyElement = QueryDocument.CreateElement("ParentUN")
                            MyElement.SetAttribute("name", MyTimeMember.MCPBaseElement.UniqueName.ToString)
                            MyParent.AppendChild(MyElement)
                        End If

                        ' Same chain walk as the Child branch, but without the extra MCPPrev
                        ' start step, so the saved chain begins at the outermost
                        ' ParentCPMember. Example: base B with ParentCPMember A gives the list
                        ' B, A, written as A, B.
                        If Not (MyTimeMember.MCPBaseElement Is Nothing) Then
                            ' The chain starts from the same base element whose names were just
                            ' written.
                            Dim MCPBaseElement As CPMember = MyTimeMember.MCPBaseElement
                            Dim ParentMyCPMember As CPMember = MCPBaseElement.ParentCPMember
                            Dim tmpCPMembers As New CPMembers()
                            tmpCPMembers.Add(MCPBaseElement, True)
                            ' As in the Child branch, each pass adds one ancestor and climbs one
                            ' link, and ParentCPMember links must not form a cycle.
                            Do While Not ParentMyCPMember Is Nothing
                                tmpCPMembers.Add(ParentMyCPMember, True)
                                If Not ParentMyCPMember.ParentCPMember Is Nothing Then
                                    ParentMyCPMember = ParentMyCPMember.ParentCPMember
                                Else
                                    ' Exit Do ends the walk at the outermost member. No Prev step
                                    ' is added for that member's Parent on this path.
                                    ParentMyCPMember = Nothing
                                    Exit Do
                                End If
                            Loop
                            ' Unlike the Child branch, the final append of this chain is not
                            ' wrapped in Try. An exception there reaches the caller instead of
                            ' showing a message box.
                            If tmpCPMembers.Count > 0 Then
                                Dim CPParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                                ' Reverse order again, so the outermost step comes first and
                                ' the base element last.
                                For i As Integer = tmpCPMembers.Count - 1 To 0 Step -1

                                    ' One step element per list entry, filled by the Case for its
                                    ' option and then added to the wrapper in loop order.
                                    Dim CP_ParentMember As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                    CP_ParentMember.SetAttribute("Direction", tmpCPMembers.Item(i).CPMemberOption.ToString)
                                    ' Keep in step with the Child branch writer. This one also
                                    ' handles related-tuple steps.
                                    Select Case tmpCPMembers.Item(i).CPMemberOption
                                        ' Prev steps come only from members already in the
                                        ' ParentCPMember chain, because this branch builds no
                                        ' start step of its own.
                                        Case CPMember.CPOption.MCPPrev
                                            Dim MUNUniQueName As XmlElement = QueryDocument.CreateElement("MUN")
                                            MUNUniQueName.SetAttribute("name", tmpCPMembers.Item(i).UniqueName)
                                            CP_ParentMember.AppendChild(MUNUniQueName)
                                            Dim MUNCaption As XmlElement = QueryDocument.CreateElement("MC")
                                            MUNCaption.SetAttribute("name", tmpCPMembers.Item(i).Caption)
                                            CP_ParentMember.AppendChild(MUNCaption)
                                        ' Only the level's unique name is saved for a descendants
                                        ' step.
                                        Case CPMember.CPOption.MCPDescendants
                                            Dim DescendantsAttributeLevel As XmlElement = QueryDocument.CreateElement("DescendantLevel")
                                            ' As in the Child branch, an MCPDescendants step
                                            ' must have DescendantLevel set.
                                            DescendantsAttributeLevel.SetAttribute("name", tmpCPMembers.Item(i).DescendantLevel.UniqueName)
                                            CP_ParentMember.AppendChild(DescendantsAttributeLevel)
                                        ' Same layout as the Addition case in the Child branch,
                                        ' with independent tests for the two math base values.
                                        Case CPMember.CPOption.MCPAddition
                                            Dim MUNUniQueName As XmlElement = QueryDocument.CreateElement("MUN")
                                            MUNUniQueName.SetAttribute("name", tmpCPMembers.Item(i).UniqueName)
                                            CP_ParentMember.AppendChild(MUNUniQueName)
                                            Dim MUNCaption As XmlElement = QueryDocument.CreateElement("MC")
                                            MUNCaption.SetAttribute("name", tmpCPMembers.Item(i).Caption)
                                            CP_ParentMember.AppendChild(MUNCaption)
                                            If Not (tmpCPMembers.Item(i).MathBaseMemberUniqueName Is Nothing) Then
                                                Dim MathBaseMemberUniqueName As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                                MathBaseMemberUniqueName.SetAttribute("name", tmpCPMembers.Item(i).MathBaseMemberUniqueName)
                                                CP_ParentMember.AppendChild(MathBaseMemberUniqueName)
                                            End If
                                            If Not (tmpCPMembers.Item(i).MathBaseMemberCaption Is Nothing) Then
                                                Dim MathBaseMemberCaption As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                                MathBaseMemberCaption.SetAttribute("name", tmpCPMembers.Item(i).MathBaseMemberCaption)
                                                CP_ParentMember.AppendChild(MathBaseMemberCaption)
                                            End If
                                        ' Related-tuple steps are written only in this branch;
                                        ' in a Child chain they keep just their Direction.
                                        ' Both tuple options share one layout.
                                        Case CPMember.CPOption.MCPRelatedTuple, CPMember.CPOption.MCPRelatedTuple_C

                                            ' Seven elements describe a related-tuple step, each
                                            ' with its value in a name attribute.
                                            Dim MUN As XmlElement = QueryDocument.CreateElement("SET_UN")
                                            MUN.SetAttribute("name", tmpCPMembers.Item(i).TupleMembersUN)
                                            CP_ParentMember.AppendChild(MUN)

                                            Dim HIE As XmlElement = QueryDocument.CreateElement("HIERARCHY_UN")
                                            ' The step's Heirarchy must be set, or this
                                            ' dereference throws out of the method.
                                            HIE.SetAttribute("name", tmpCPMembers.Item(i).Heirarchy.UniqueName)
                                            CP_ParentMember.AppendChild(HIE)

                                            Dim SET_CAPTION As XmlElement = QueryDocument.CreateElement("SET_CAPTION")
                                            SET_CAPTION.SetAttribute("name", tmpCPMembers.Item(i).TupleCaption)
                                            CP_ParentMember.AppendChild(SET_CAPTION)

                                            Dim SET_WITHEXPRESSION As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION")
                                            SET_WITHEXPRESSION.SetAttribute("name", tmpCPMembers.Item(i).WithMemberExpression)
                                            CP_ParentMember.AppendChild(SET_WITHEXPRESSION)

                                            Dim SET_WITHEXPRESSION_STRINGS As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS")
                                            ' TupleWithExpressionPack is called once per tuple
                                            ' step, and its returned text is stored as is.
                                            SET_WITHEXPRESSION_STRINGS.SetAttribute("name", tmpCPMembers.Item(i).TupleWithExpressionPack())
                                            CP_ParentMember.AppendChild(SET_WITHEXPRESSION_STRINGS)

                                            Dim SET_HIERARCHIES As XmlElement = QueryDocument.CreateElement("SET_HIERARCHIES")
                                            SET_HIERARCHIES.SetAttribute("name", tmpCPMembers.Item(i).TupleHierarchiesUN)
                                            CP_ParentMember.AppendChild(SET_HIERARCHIES)

                                            Dim SET_DIMENSIONS As XmlElement = QueryDocument.CreateElement("SET_DIMENSIONS")
                                            SET_DIMENSIONS.SetAttribute("name", tmpCPMembers.Item(i).TupleDimensionsUN)
                                            CP_ParentMember.AppendChild(SET_DIMENSIONS)

                                        ' A Change step in this chain stores only its Lag, just
                                        ' like the Child branch.
                                        Case CPMember.CPOption.MCPChange
                                            Dim xLag As XmlElement = QueryDocument.CreateElement("Lag")
                                            xLag.SetAttribute("name", tmpCPMembers.Item(i).Lag.ToString)
                                            CP_ParentMember.AppendChild(xLag)
                                        ' Same layout as the Marked case in the Child branch. The
                                        ' step's Caption must be set, since ToString is called on
                                        ' it.
                                        Case CPMember.CPOption.MCPMarked
                                            Dim xvalue As XmlElement = QueryDocument.CreateElement("MojPomak")
                                            xvalue.SetAttribute("MojPomak", tmpCPMembers.Item(i).MojPomak.ToString)
                                            CP_ParentMember.AppendChild(xvalue)
                                            Dim xMojFormat As XmlElement = QueryDocument.CreateElement("MojFormat")
                                            xMojFormat.SetAttribute("MojFormat", tmpCPMembers.Item(i).MojFormat.ToString)
                                            CP_ParentMember.AppendChild(xMojFormat)
                                            Dim xLevelUN As XmlElement = QueryDocument.CreateElement("LevelUN")
                                            ' The step's Parent and that parent's Level must be
                                            ' set for Marked steps.
                                            xLevelUN.SetAttribute("LevelUN", tmpCPMembers.Item(i).Parent.Level.UniqueName.ToString)
                                            CP_ParentMember.AppendChild(xLevelUN)
                                            Dim xMemberUN As XmlElement = QueryDocument.CreateElement("MemberUN")
                                            xMemberUN.SetAttribute("MemberUN", tmpCPMembers.Item(i).Parent.UniqueName.ToString)
                                            CP_ParentMember.AppendChild(xMemberUN)
                                            Dim xCaption As XmlElement = QueryDocument.CreateElement("Caption")
                                            xCaption.SetAttribute("Caption", tmpCPMembers.Item(i).Caption.ToString)
                                            CP_ParentMember.AppendChild(xCaption)
                                        ' Exit Select here also leaves the step in the chain with
                                        ' only its Direction.
                                        Case CPMember.CPOption.MCPInnerFunction
                                            If tmpCPMembers.Item(i).CPInnerFunction Is Nothing Then
                                                Exit Select
                                            End If
                                            Dim MyInnerFunction = tmpCPMembers.Item(i).CPInnerFunction
                                            ' Same layout as the InnerFunction element in the
                                            ' Child branch, including adding it to the step
                                            ' whether or not parameters exist.
                                            Dim CPInnerFunctionQPE As XmlElement = QueryDocument.CreateElement("InnerFunction")
                                            Dim Cdata As XmlCDataSection
                                            Dim CdataElement As XmlElement

                                            CdataElement = QueryDocument.CreateElement("FunctionIsLocal")
                                            Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionIsLocal))
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionItemName")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionItemName)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionName")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionName)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionStandardOrder")
                                            Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyInnerFunction.FunctionStandardOrder))
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionExpression")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionWithExpression")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.WithExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            CdataElement = QueryDocument.CreateElement("FunctionHelperExpression")
                                            Cdata = QueryDocument.CreateCDataSection(MyInnerFunction.FunctionHelperExpression)
                                            CdataElement.AppendChild(Cdata)
                                            CPInnerFunctionQPE.AppendChild(CdataElement)

                                            If Not (MyInnerFunction.FunctionParameters Is Nothing) AndAlso MyInnerFunction.FunctionParameters.Count > 0 Then
                                                Dim CPQueryAxisFunctionParameters As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                                For Each MyCPInnerFunctionParameter As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerFunctionParameter In MyInnerFunction.FunctionParameters
                                                    Dim CPQueryAxisFunctionParameter As XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                    CdataElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                                    ' Enums stored as integers, as in the Child branch.
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyCPInnerFunctionParameter.ParameterExpressionConnector)))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyCPInnerFunctionParameter.ParameterIsNumeric))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterOperator")
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(MyCPInnerFunctionParameter.ParameterOperator)))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                                    Cdata = QueryDocument.CreateCDataSection(XmlConvert.ToString(MyCPInnerFunctionParameter.ParameterValueNumeric))
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterValueExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterValueExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CdataElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                                    Cdata = QueryDocument.CreateCDataSection(MyCPInnerFunctionParameter.ParameterMembersExpression)
                                                    CdataElement.AppendChild(Cdata)
                                                    CPQueryAxisFunctionParameter.AppendChild(CdataElement)

                                                    CPQueryAxisFunctionParameters.AppendChild(CPQueryAxisFunctionParameter)
                                                Next
                                                CPInnerFunctionQPE.AppendChild(CPQueryAxisFunctionParameters)
                                            End If
                                            CP_ParentMember.AppendChild(CPInnerFunctionQPE)
                                    End Select

                                    ' Every step, including those whose Case wrote nothing, ends
                                    ' up under the wrapper in the same reverse order.
                                    CPParentMembers.AppendChild(CP_ParentMember)
                                Next
                                ' MyElement here is always the ParentUN element from the block
                                ' above, because both blocks test MCPBaseElement. The chain is
                                ' therefore nested under ParentUN, and this append never meets
                                ' Nothing.
                                MyElement.AppendChild(CPParentMembers)
                            End If
                        End If
                    End If
                End If
            ' Range members save only their DefaultAction and parallel periods. Unlike
            ' PeriodToDate, there is no aggregate caption, no period-to-date levels, no
            ' caption or unique name, and no chain.
            Case ParserObjectEnum.Range
                ' Without a server object nothing is written for a Range member.
                If Not (MyParserObject.ServerObject Is Nothing) Then
                    ' Exact type match, so subclasses of RangeMember write nothing.
                    If MyParserObject.ServerObject.GetType Is GetType(RangeMember) Then
                        ' The exact type test just above makes this conversion succeed every time
                        ' it is reached.
                        Dim MyRangeMember As RangeMember = CType(MyParserObject.ServerObject, RangeMember)
                        ' Direction again holds DefaultAction's text, as in the PeriodToDate
                        ' branch.
                        MyParent.SetAttribute("Direction", MyRangeMember.DefaultAction.ToString)
                        ' CPParallelPeriods is read without a Nothing test, so a RangeMember must
                        ' carry the collection even when it is empty. With no periods, only
                        ' Direction is written.
                        If MyRangeMember.CPParallelPeriods.Count > 0 Then
                            MyElement = QueryDocument.CreateElement("ParallelPeriods")
                            ' Only the aggregate name is stored here, without the caption that
                            ' the PeriodToDate branch adds.
                            MyElement.SetAttribute("name", MyRangeMember.DefaultAggregateName)
                            ' Each parallel period is written with the same four attributes as in
                            ' the PeriodToDate branch, and each period must have a Level.
                            For Each CPParallelPeriod As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPParallelPeriod In MyRangeMember.CPParallelPeriods
                                Dim ParallelPeriod As XmlElement = QueryDocument.CreateElement("ParallelPeriod")
                                ParallelPeriod.SetAttribute("LevelUniqueName", CPParallelPeriod.Level.UniqueName)
                                ParallelPeriod.SetAttribute("Lag", CPParallelPeriod.Lag.ToString)
                                ParallelPeriod.SetAttribute("type", CPParallelPeriod.CPParallelPeriodOption.ToString)
                                ParallelPeriod.SetAttribute("name", CPParallelPeriod.Name)
                                MyElement.AppendChild(ParallelPeriod)
                            Next
                            ' The group is attached after all periods are added. No chain follows,
                            ' so MyElement is not read again.
                            MyParent.AppendChild(MyElement)
                        End If
                    End If
                End If
        End Select
    End Sub

#End Region


#End Region


End Class
