' Writes the column axis of a query into its XML query document, turning a list of parser objects
' into QueryAxisMember elements under QueryColumnAxis/QueryAxisMembers and saving the document to
' ItemFile. Control runs from locating or creating the axis containers, through emptying and
' saving the member list, to cloning the input into the cached mvarColumnParserObjects list, which
' is then what the write loop reads. Each element gets shared attributes and type-specific
' attributes, then one of three layouts chosen by its server object: a CPLevel with an inner
' function, a function-type CPMember, or anything else, with ancestor chains written farthest
' first. The document, the axis element field, the cached list and the file path are shared with
' the rest of the class, so the order of save, clear and refill decides what other code finds in
' them afterwards.
Imports System.Data.OleDb
Imports GarroTix.Array
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Utility
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80.Constants.EnumNames
Imports GarroTix.MDXWriter
Imports GarroTix.Common.Licensing
Imports GarroTix.Common.Security
Imports GarroTix.MiniGraph
Imports GarroTix.Orion.Classes
Imports GarroTix.Orion.Common

Partial Public Class QueryDesigner
    Inherits QueryBase
    Implements ILocalization

#Region "Methods"

    ''' <summary>
    ''' Rebuilds the QueryAxisMembers list of the column axis from MyParserObjects and saves
    ''' QueryDocument to ItemFile twice: once right after emptying the list and once after
    ''' refilling it. Existing QueryAxisFunctions children are kept as they are. Passing Nothing
    ''' or an empty collection leaves both the file and mvarColumnParserObjects with no column
    ''' members.
    ''' </summary>
    Public Sub AddColumnMembers(ByRef MyParserObjects As ParserObjects)
        ' Default parametar metode predstavlja Članstvo koji se citira u Tabeli kao Aktivno
        If QueryDocument Is Nothing Then Return
        ' The members and functions containers are tracked in locals that start as Nothing; after
        ' the lookup, a Nothing local means that container is created and appended, and a
        ' non-Nothing one is reused in place. elmQueryAxisColumns serves only as the loop variable
        ' for reading each axis child's Name.
        Dim elmQueryAxisColumns As Xml.XmlElement = Nothing
        Dim elmQueryAxisMembers As Xml.XmlElement = Nothing
        Dim elmQueryAxisFunctions As Xml.XmlElement = Nothing
        ' elmQueryAxisMember is reassigned to a brand-new element at the top of each pass of the
        ' write loop, so attributes set for one member never leak into the next one.
        Dim elmQueryAxisMember As Xml.XmlElement
        ' parserObject walks the caller's collection only to obtain clones; the write loop reads
        ' the cache, and nothing in this method assigns to the caller's objects.
        Dim parserObject As ParserObject
        ' mtmc holds each clone during the fill loop and is then reused as the write loop's
        ' variable over the cached list, so from then on it refers to each cached object in turn.
        Dim mtmc As ParserObject
        ' A new axis element is created with both containers already inside, so the checks
        ' below find them. This method does not insert the new element into the document tree
        ' itself.
        If mvarItemColumnAxis Is Nothing Then
            ' QueryColumnAxis, QueryAxisMembers and QueryAxisFunctions are the exact names the
            ' lookup branch matches on later calls; renaming any of them here without the same
            ' change there would make the next call miss the existing containers and append new
            ' ones beside them.
            mvarItemColumnAxis = QueryDocument.CreateElement("QueryColumnAxis")
            elmQueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            elmQueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
            ' Appending members before functions gives a fresh axis the order QueryAxisMembers
            ' then QueryAxisFunctions; on the reuse path a missing container is instead appended
            ' after whatever children the axis already holds.
            mvarItemColumnAxis.AppendChild(elmQueryAxisMembers)
            mvarItemColumnAxis.AppendChild(elmQueryAxisFunctions)
        Else
            ' When the held element has some other name, neither container is looked up. Both
            ' are then created fresh and appended to that element below.
            If mvarItemColumnAxis.Name.Equals("QueryColumnAxis") Then
                ' An axis with no children skips the scan and leaves both locals Nothing, so both
                ' containers are created and appended below, just as for an axis element carrying
                ' another name.
                If Not mvarItemColumnAxis.ChildNodes Is Nothing Then
                    If mvarItemColumnAxis.ChildNodes.Count > 0 Then
                        ' The loop variable is typed XmlElement, so every child of the axis
                        ' must be an element; any other node kind fails the cast. Other
                        ' children, such as the member properties, are passed over.
                        For Each elmQueryAxisColumns In mvarItemColumnAxis.ChildNodes
                            ' The Select has no Case Else, so children with other names are
                            ' neither matched nor removed. If two children share a matched name,
                            ' the later one overwrites the local, and only that one is cleared and
                            ' refilled.
                            Select Case elmQueryAxisColumns.Name
                                Case "QueryAxisMembers"
                                    ' Reusing the found element keeps its position among the axis
                                    ' children and leaves its siblings alone, which is what lets
                                    ' QueryAxisFunctions and any other children pass through a
                                    ' rebuild untouched.
                                    elmQueryAxisMembers = elmQueryAxisColumns
                                Case "QueryAxisFunctions"
                                    ' QueryAxisFunctions is located only so that it is not created
                                    ' a second time; this method never reads or changes its
                                    ' children.
                                    elmQueryAxisFunctions = elmQueryAxisColumns
                            End Select
                        Next
                    End If
                End If
            End If
        End If
        ' The members container is either found or created here; in both cases it is empty
        ' before the new list is written.
        If elmQueryAxisMembers Is Nothing Then
            ' This runs when no members container was found: the existing axis had no such child,
            ' had no children at all, or carries another name. Appending puts the new container
            ' after the existing children, so it may then follow QueryAxisFunctions in the file.
            elmQueryAxisMembers = QueryDocument.CreateElement("QueryAxisMembers")
            mvarItemColumnAxis.AppendChild(elmQueryAxisMembers)
        Else
            ' A container that is already childless skips RemoveAll, so any attributes it carries
            ' stay; they are dropped only when there were saved members to remove.
            If Not elmQueryAxisMembers.ChildNodes Is Nothing Then
                If elmQueryAxisMembers.ChildNodes.Count > 0 Then
                    ' XmlElement.RemoveAll drops the element's attributes as well as its
                    ' children. Anything stored on QueryAxisMembers itself is lost together
                    ' with the previously saved members.
                    elmQueryAxisMembers.RemoveAll()
                End If
            End If
        End If
        ' The functions container is created only when absent, and this method never clears
        ' its existing contents.
        If elmQueryAxisFunctions Is Nothing Then
            ' When both containers were missing on the reuse path, this one is appended right
            ' after the members container created above, so the two end up in the same order as in
            ' a freshly built axis.
            elmQueryAxisFunctions = QueryDocument.CreateElement("QueryAxisFunctions")
            mvarItemColumnAxis.AppendChild(elmQueryAxisFunctions)
        End If
        ' This save runs before the input is checked, so the emptied member list reaches the
        ' file even when the method returns early below. If anything later in the method
        ' throws, the file stays in this emptied state until the next successful call.
        QueryDocument.Save(ItemFile)
        ' The cached list is emptied before the input is checked, so a missing or empty
        ' MyParserObjects also clears the in-memory column members.
        If Not mvarColumnParserObjects Is Nothing Then
            ' Clear acts on the existing list object rather than replacing it, so the clones added
            ' below go into the same object that mvarColumnParserObjects already referred to.
            mvarColumnParserObjects.Clear()
        End If
        ' Both early exits below skip the second save, so the file keeps exactly what the first
        ' save wrote: an empty members container next to a functions container left as it was.
        If MyParserObjects Is Nothing Then
            Exit Sub
        Else
            If MyParserObjects.Count <= 0 Then
                Exit Sub
            End If
        End If
        ' The saved order follows MyParserObjects. A Clone that returns Nothing is skipped:
        ' with inputs A, B, C where B's clone is Nothing, the cached list and the file hold A,
        ' C.
        For Each parserObject In MyParserObjects
            ' Only what Clone returns enters the cache, and the write loop reads the cache rather
            ' than MyParserObjects; the input is walked with For Each, so its enumeration order
            ' becomes the cached and saved order.
            mtmc = parserObject.Clone
            If Not mtmc Is Nothing Then
                ' Add appends each clone at the end of the cached list, so the cached order
                ' follows the input's enumeration order with Nothing clones dropped.
                mvarColumnParserObjects.Add(mtmc)
            End If
        Next
        ' This check runs after the fill, so it also catches the case where every clone came back
        ' Nothing: with two inputs whose clones are both Nothing the method returns here, and the
        ' file keeps the emptied list from the first save.
        If mvarColumnParserObjects Is Nothing Then
            Exit Sub
        Else
            If mvarColumnParserObjects.Count <= 0 Then
                Exit Sub
            End If
        End If
        ' One QueryAxisMember element is written per cached object. The type-specific blocks
        ' below add to each other: a CPMember gets DefinitionString here and then also passes
        ' through one of the three branches further down.
        For Each mtmc In mvarColumnParserObjects
            ' Each QueryAxisMember is a fresh element from QueryDocument, so the attribute set
            ' written for one member starts empty and never carries into the next.
            elmQueryAxisMember = QueryDocument.CreateElement("QueryAxisMember")
            ' The enum member name is stored, so renaming an ObjectType member changes how
            ' existing files read back.
            elmQueryAxisMember.SetAttribute("type", mtmc.ObjectType.ToString)
            ' DimensionUniqueName, LevelUniqueName and LevelDepth are taken from the parser object
            ' and written for each member, including calculated members, sets and levels, before
            ' any type-specific attribute is added.
            elmQueryAxisMember.SetAttribute("DimensionUniqueName", mtmc.DimensionUniqueName)
            ' Attribute names are the file format shared with the reader, so keep every
            ' spelling exactly as written.
            elmQueryAxisMember.SetAttribute("HeirarchyUniqueName", mtmc.HierarchyUniqueName)
            elmQueryAxisMember.SetAttribute("LevelUniqueName", mtmc.LevelUniqueName)
            ' LevelDepth is turned into text with ToString rather than XmlConvert, so its saved
            ' form is whatever ToString returns for that value, unlike the booleans just below.
            elmQueryAxisMember.SetAttribute("LevelDepth", mtmc.LevelDepth.ToString)

            ' XmlConvert writes booleans as lowercase "true" and "false", not the "True" and
            ' "False" that Boolean.ToString gives. Whatever reads these values must accept the
            ' XmlConvert form.
            elmQueryAxisMember.SetAttribute("IsIncluded", XmlConvert.ToString(mtmc.IsIncluded))
            ' The property is read with the spelling Isvisible while the attribute is written as
            ' IsVisible; only the attribute name is part of the file.
            elmQueryAxisMember.SetAttribute("IsVisible", XmlConvert.ToString(mtmc.Isvisible))

            ' 25.04.2016. : Nije bilo bitno da li je Clan LocalCalcMember
            If (mtmc.ServerObject.GetType() = GetType(LocalCalculatedMember)) Then
                ' A calculated member keeps its MDX expression, parent member and name.
                ' ParentMember must not be Nothing because its UniqueName is read without a
                ' check.
                elmQueryAxisMember.SetAttribute("MdxExpression", CType(mtmc.ServerObject, LocalCalculatedMember).Expression)
                ' Parent Member to je Dimenzija, Hijerarhija, Nivo, a možda je i Clan
                elmQueryAxisMember.SetAttribute("ParentMember", CType(mtmc.ServerObject, LocalCalculatedMember).ParentMember.UniqueName)
                ' The calculated member's Name goes into its own attribute here, while the
                ' element's UniqueName attribute is written later from the parser object in the
                ' final Else, so both names end up on the same element.
                elmQueryAxisMember.SetAttribute("Name", CType(mtmc.ServerObject, LocalCalculatedMember).Name)
            End If

            ' A local calculated set stores only its expression here; its UniqueName comes
            ' from the parser object in the final Else.
            If (mtmc.ServerObject.GetType() = GetType(LocalCalculatedSet)) Then
                ' These type tests compare with GetType() equality, so only the exact type
                ' matches; an object of a derived type gets none of these attributes and still
                ' reaches the final Else for its UniqueName.
                elmQueryAxisMember.SetAttribute("MdxExpression", CType(mtmc.ServerObject, LocalCalculatedSet).Expression)
            End If

            ' Named sets also store their dimensions and group. NamedSetGroup must not be
            ' Nothing because its name and unique name are read without a check.
            If (mtmc.ServerObject.GetType() = GetType(NamedSet)) Then
                ' A named set's expression comes from SetExpression rather than Expression, yet is
                ' written under the same MdxExpression attribute as calculated members and sets,
                ' so the type attribute is what tells a reader which kind of object the expression
                ' belongs to.
                elmQueryAxisMember.SetAttribute("MdxExpression", CType(mtmc.ServerObject, NamedSet).SetExpression)
                ' SetDimensions is written as a single attribute value, so however many dimensions
                ' it names are stored together in one string.
                elmQueryAxisMember.SetAttribute("Dimensions", CType(mtmc.ServerObject, NamedSet).SetDimensions)
                elmQueryAxisMember.SetAttribute("NamedSetGroupName", CType(mtmc.ServerObject, NamedSet).NamedSetGroup.Name)
                elmQueryAxisMember.SetAttribute("NamedSetGroupUniqueName", CType(mtmc.ServerObject, NamedSet).NamedSetGroup.UniqueName)
            End If

            ' Every CPMember records its DefinitionString on the member element, whatever its
            ' option.
            If mtmc.ServerObject.GetType() = GetType(CPMember) Then
                ' Attributes are added in code order, so in the file text a CPMember's
                ' DefinitionString comes before any MojPomak, MojFormat, Direction or UniqueName
                ' set further down.
                elmQueryAxisMember.SetAttribute("DefinitionString", CType(mtmc.ServerObject, CPMember).DefinitionString)
            End If

            ' This second test of the same type keeps the time-shift check apart from
            ' DefinitionString; a ts_Pomjeranje_Vremena member then also reaches the final branch,
            ' where it gets Direction and its UniqueName from Parent.
            If (mtmc.ServerObject.GetType() = GetType(CPMember)) Then
                ' Only the ts_Pomjeranje_Vremena option adds MojPomak and MojFormat as
                ' attributes of the member element.
                If CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Pomjeranje_Vremena Then
                    ' MojPomak and MojFormat are handed to SetAttribute without an explicit
                    ' conversion here, whereas the ancestor loops further down call ToString on
                    ' the same properties before writing them.
                    elmQueryAxisMember.SetAttribute("MojPomak", CType(mtmc.ServerObject, CPMember).MojPomak)
                    elmQueryAxisMember.SetAttribute("MojFormat", CType(mtmc.ServerObject, CPMember).MojFormat)
                End If
            End If

            ' Branch 1 covers a CPLevel that carries an inner function. Is against the exact
            ' type means subclasses fall through to the final Else. The result is an
            ' InnerFunctions element listing the functions of the ParentCPLevel chain,
            ' followed by the level's own function.
            If Not mtmc.ServerObject Is Nothing AndAlso mtmc.ServerObject.GetType() Is GetType(CPLevel) AndAlso Not CType(mtmc.ServerObject, CPLevel).CPInnerFunction Is Nothing Then
                ' The level's own unique name is stored here, not the parser object's.
                elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPLevel).Level.UniqueName)
                ' Inner function reconstuciton only for OLAP Members
                Dim tmpCPLevel As CPLevel = CType(mtmc.ServerObject, CPLevel)
                ' This container is created up front and always attached at the end of the
                ' branch, even when no entry is added to it.
                Dim elmCPLevelInnerFunctions As Xml.XmlElement = QueryDocument.CreateElement("InnerFunctions")
                ' A level without a ParentCPLevel skips the ancestor walk, so its InnerFunctions
                ' holds only its own entry; with a parent chain the ancestors' entries come first.
                If Not CType(mtmc.ServerObject, CPLevel).ParentCPLevel Is Nothing Then
                    ' Ancestors are collected from nearest to farthest. The walk ends only
                    ' when a ParentCPLevel is Nothing, so the chain must not loop back on
                    ' itself.
                    Dim tmpChildCPLevel As CPLevel = tmpCPLevel.ParentCPLevel
                    ' Despite its name, tmpChildCPLevel holds ancestors: it starts at the
                    ' immediate parent and moves one ParentCPLevel outward on each pass.
                    Dim tmpChildCPLevels As New CPLevels
                    While Not tmpChildCPLevel Is Nothing
                        tmpChildCPLevels.Add(tmpChildCPLevel, True)
                        ' Example: for level L with parent P and grandparent G, the loop adds P,
                        ' steps to G, adds G, finds G has no parent and sets the variable to
                        ' Nothing, so the While ends with two entries.
                        If Not tmpChildCPLevel.ParentCPLevel Is Nothing Then
                            tmpChildCPLevel = tmpChildCPLevel.ParentCPLevel
                        Else
                            tmpChildCPLevel = Nothing
                        End If
                    End While
                    ' The walk starts from a parent already known to be non-Nothing and adds it
                    ' before any test, so the count is at least one whenever this point is
                    ' reached.
                    If tmpChildCPLevels.Count > 0 Then
                        ' Walking the collected list backwards writes the farthest ancestor
                        ' first. Example: level L with parent P and grandparent G collects [P,
                        ' G], then writes G, P, and finally L's own function below.
                        For childrenCount As Integer = tmpChildCPLevels.Count - 1 To 0 Step -1
                            ' A failure while writing one ancestor skips only that ancestor.
                            ' Its partly built InnerFunction is never attached, because
                            ' attaching is the last step inside the Try.
                            Try
                                ' With binds the ancestor for the whole entry, so every
                                ' leading-dot access below reads that ancestor's
                                ' CPInnerFunction.
                                With tmpChildCPLevels.Item(childrenCount)
                                    ' An ancestor whose CPInnerFunction is Nothing adds no entry,
                                    ' so the number of InnerFunction children can be smaller than
                                    ' the chain: for L, P, G where only G has a function, the
                                    ' container holds G's entry and then L's.
                                    If Not .CPInnerFunction Is Nothing Then
                                        ' All elements for an ancestor are declared inside the
                                        ' With block, so each ancestor gets its own fresh nodes
                                        ' and none are shared or moved between entries.
                                        Dim elmQAMenuFunction As Xml.XmlElement = QueryDocument.CreateElement("InnerFunction")
                                        Dim elmFunctionIsLocal As Xml.XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                                        ' Values go into CDATA sections, so MDX text
                                        ' containing characters such as < or & is stored
                                        ' without entity escaping.
                                        Dim element3n As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(.CPInnerFunction.FunctionIsLocal))
                                        ' Each property becomes a child element containing a
                                        ' single CDATA node, and the children are appended in the
                                        ' numbered order of the step markers, which is the order a
                                        ' reader meets them in the file.
                                        elmFunctionIsLocal.AppendChild(element3n)
                                        elmQAMenuFunction.AppendChild(elmFunctionIsLocal)
                                        ' 2) FunctionItemName
                                        Dim elmFunctionItemName As Xml.XmlElement = QueryDocument.CreateElement("FunctionItemName")
                                        ' FunctionItemName, FunctionName and the three expression
                                        ' properties are strings placed into CDATA unchanged,
                                        ' while FunctionIsLocal and FunctionStandardOrder are
                                        ' converted with XmlConvert first.
                                        Dim elmFunctionItemNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(.CPInnerFunction.FunctionItemName)
                                        elmFunctionItemName.AppendChild(elmFunctionItemNamen)
                                        elmQAMenuFunction.AppendChild(elmFunctionItemName)
                                        ' 3) FunctionName
                                        Dim elmFunctionName As Xml.XmlElement = QueryDocument.CreateElement("FunctionName")
                                        Dim elmFunctionNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(.CPInnerFunction.FunctionName)
                                        elmFunctionName.AppendChild(elmFunctionNamen)
                                        elmQAMenuFunction.AppendChild(elmFunctionName)
                                        ' 4) FunctionStandardOrder
                                        Dim elmFunctionStandardOrder As Xml.XmlElement = QueryDocument.CreateElement("FunctionStandardOrder")
                                        ' FunctionStandardOrder goes through XmlConvert, so it
                                        ' is written the same way under every culture.
                                        Dim elmFunctionStandardOrdern As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(.CPInnerFunction.FunctionStandardOrder))
                                        elmFunctionStandardOrder.AppendChild(elmFunctionStandardOrdern)
                                        elmQAMenuFunction.AppendChild(elmFunctionStandardOrder)
                                        ' 5) Expression
                                        Dim elmFunctionExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionExpression")
                                        Dim elmFunctionExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(.CPInnerFunction.FunctionExpression)
                                        elmFunctionExpression.AppendChild(elmFunctionExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionExpression)
                                        ' 5.1) With Expression
                                        Dim elmFunctionWithExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionWithExpression")
                                        ' The value comes from the WithExpression property but is
                                        ' saved under FunctionWithExpression, the same element
                                        ' name used by the level's own entry and by each member
                                        ' function entry.
                                        Dim elmFunctionWithExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(.CPInnerFunction.WithExpression)
                                        elmFunctionWithExpression.AppendChild(elmFunctionWithExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionWithExpression)
                                        ' 5.1.1) Helper Expression
                                        Dim elmFunctionHelperExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionHelperExpression")
                                        ' FunctionHelperExpression is the seventh and last fixed
                                        ' child; anything after it inside an InnerFunction can
                                        ' only be the optional parameters container.
                                        Dim elmFunctionHelperExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(.CPInnerFunction.FunctionHelperExpression)
                                        elmFunctionHelperExpression.AppendChild(elmFunctionHelperExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionHelperExpression)
                                        ' 6) Parameters
                                        If Not .CPInnerFunction.FunctionParameters Is Nothing AndAlso .CPInnerFunction.FunctionParameters.Count > 0 Then
                                            Dim elmQueryAxisFunctionParameters As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                            For Each cpIfp As CPInnerFunctionParameter In .CPInnerFunction.FunctionParameters
                                                ' Each parameter gets a fresh
                                                ' QueryAxisFunctionParameter whose seven children
                                                ' follow the numbered steps: connector, expression,
                                                ' numeric flag, operator, numeric value, value
                                                ' expression and members expression.
                                                Dim elmQAMenuFunctionParameter As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                ' 1) ParameterExpressionConnector
                                                Dim elmParameterExpressionConnector As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                                ' Connector and operator enums are stored as
                                                ' integers, so the file depends on their numeric
                                                ' values, not their names. Renumbering or reordering
                                                ' those enum members changes the meaning of files
                                                ' already saved.
                                                Dim elmParameterExpressionConnectorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterExpressionConnector)))
                                                elmParameterExpressionConnector.AppendChild(elmParameterExpressionConnectorn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterExpressionConnector)
                                                ' 2) ParameterExpression
                                                Dim elmParameterExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpression")
                                                ' ParameterExpression is raw text in CDATA, while
                                                ' its neighbours, the connector before it and the
                                                ' flag after it, hold XmlConvert output, so each
                                                ' child needs its own parsing rule.
                                                Dim elmParameterExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterExpression)
                                                elmParameterExpression.AppendChild(elmParameterExpressionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterExpression)
                                                ' 3) ParameterIsNumeric
                                                Dim elmParameterIsNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                                ' ParameterIsNumeric is written for each parameter,
                                                ' true or false, and both ParameterValueNumeric and
                                                ' ParameterValueExpression follow it whatever its
                                                ' value.
                                                Dim elmParameterIsNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterIsNumeric))
                                                elmParameterIsNumeric.AppendChild(elmParameterIsNumericn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterIsNumeric)
                                                ' 4) ParameterOperator
                                                Dim elmParameterOperator As Xml.XmlElement = QueryDocument.CreateElement("ParameterOperator")
                                                ' Example: an operator whose enum value is 3 is
                                                ' saved as the text 3; the enum member's name never
                                                ' appears in the file.
                                                Dim elmParameterOperatorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterOperator)))
                                                elmParameterOperator.AppendChild(elmParameterOperatorn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterOperator)
                                                ' 5) ParameterValueNumeric
                                                Dim elmParameterValueNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                                ' XmlConvert formats numbers culture-invariantly.
                                                ' For example, 2.5 is written as "2.5" even where
                                                ' the current culture uses a decimal comma.
                                                Dim elmParameterValueNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterValueNumeric))
                                                elmParameterValueNumeric.AppendChild(elmParameterValueNumericn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterValueNumeric)
                                                ' 6) ParameterValueExpression
                                                Dim elmParameterValueExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueExpression")
                                                Dim elmParameterValueExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterValueExpression)
                                                elmParameterValueExpression.AppendChild(elmParameterValueExpressionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterValueExpression)
                                                ' 7) ParameterMembersExpresion
                                                Dim elmParameterMembersExpresion As Xml.XmlElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                                ' The file contains the element name
                                                ' ParameterMembersExpression, whatever the local
                                                ' variable is called.
                                                Dim elmParameterMembersExpresionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterMembersExpression)
                                                elmParameterMembersExpresion.AppendChild(elmParameterMembersExpresionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterMembersExpresion)

                                                ' Parameters are appended in enumeration order, so a
                                                ' function with parameters A and B stores A's
                                                ' element before B's, and a reader rebuilding the
                                                ' list by document order gets the same sequence.
                                                elmQueryAxisFunctionParameters.AppendChild(elmQAMenuFunctionParameter)
                                            Next
                                            ' Each InnerFunction holds seven fixed children in
                                            ' this order: FunctionIsLocal, FunctionItemName,
                                            ' FunctionName, FunctionStandardOrder,
                                            ' FunctionExpression, FunctionWithExpression and
                                            ' FunctionHelperExpression.
                                            ' QueryAxisFunctionParameters comes last.
                                            elmQAMenuFunction.AppendChild(elmQueryAxisFunctionParameters)
                                        End If
                                        ' Entries accumulate in InnerFunctions in the reversed
                                        ' loop order, so the first InnerFunction in the file
                                        ' belongs to the farthest ancestor that has a function,
                                        ' and the level's own entry comes after all of them.
                                        elmCPLevelInnerFunctions.AppendChild(elmQAMenuFunction)
                                    End If
                                End With
                            Catch ex As Exception
                            End Try
                        Next
                    End If
                End If
                ' 1) FunctionIsLocal
                Try
                    ' Exit Try leaves the block without writing the level's own entry, but
                    ' InnerFunctions is still attached below.
                    If tmpCPLevel.CPInnerFunction Is Nothing Then
                        ' Exit Try carries control to the statement after End Try without passing
                        ' through the Catch, and that statement is where InnerFunctions is
                        ' attached.
                        Exit Try
                    End If
                    ' The level's own function is written after all ancestor entries, so it is
                    ' the last child of InnerFunctions. It follows the same layout and the
                    ' same parameter rule as the ancestor entries.
                    Dim elmQAMenuFunction As Xml.XmlElement = QueryDocument.CreateElement("InnerFunction")
                    Dim elmFunctionIsLocal As Xml.XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                    ' The level's own entry reads tmpCPLevel.CPInnerFunction directly instead of
                    ' through a With block, but produces the same seven fixed children as each
                    ' ancestor entry.
                    Dim element3n As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpCPLevel.CPInnerFunction.FunctionIsLocal))
                    elmFunctionIsLocal.AppendChild(element3n)
                    elmQAMenuFunction.AppendChild(elmFunctionIsLocal)
                    ' 2) FunctionItemName
                    Dim elmFunctionItemName As Xml.XmlElement = QueryDocument.CreateElement("FunctionItemName")
                    Dim elmFunctionItemNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPLevel.CPInnerFunction.FunctionItemName)
                    elmFunctionItemName.AppendChild(elmFunctionItemNamen)
                    elmQAMenuFunction.AppendChild(elmFunctionItemName)
                    ' 3) FunctionName
                    Dim elmFunctionName As Xml.XmlElement = QueryDocument.CreateElement("FunctionName")
                    Dim elmFunctionNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPLevel.CPInnerFunction.FunctionName)
                    elmFunctionName.AppendChild(elmFunctionNamen)
                    elmQAMenuFunction.AppendChild(elmFunctionName)
                    ' 4) FunctionStandardOrder
                    Dim elmFunctionStandardOrder As Xml.XmlElement = QueryDocument.CreateElement("FunctionStandardOrder")
                    Dim elmFunctionStandardOrdern As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpCPLevel.CPInnerFunction.FunctionStandardOrder))
                    elmFunctionStandardOrder.AppendChild(elmFunctionStandardOrdern)
                    elmQAMenuFunction.AppendChild(elmFunctionStandardOrder)
                    ' 5) Expression
                    Dim elmFunctionExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionExpression")
                    Dim elmFunctionExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPLevel.CPInnerFunction.FunctionExpression)
                    elmFunctionExpression.AppendChild(elmFunctionExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionExpression)
                    ' 5.1) With Expression
                    Dim elmFunctionWithExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionWithExpression")
                    Dim elmFunctionWithExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPLevel.CPInnerFunction.WithExpression)
                    elmFunctionWithExpression.AppendChild(elmFunctionWithExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionWithExpression)
                    ' 5.1.1) Helper Expression
                    Dim elmFunctionHelperExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionHelperExpression")
                    Dim elmFunctionHelperExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPLevel.CPInnerFunction.FunctionHelperExpression)
                    elmFunctionHelperExpression.AppendChild(elmFunctionHelperExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionHelperExpression)
                    ' 6) Parameters
                    If Not tmpCPLevel.CPInnerFunction.FunctionParameters Is Nothing AndAlso tmpCPLevel.CPInnerFunction.FunctionParameters.Count > 0 Then
                        Dim elmQueryAxisFunctionParameters As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                        ' Parameters are written in the collection's enumeration order, and
                        ' that is the order a reader finds them in the file.
                        For Each cpIfp As CPInnerFunctionParameter In tmpCPLevel.CPInnerFunction.FunctionParameters
                            Dim elmQAMenuFunctionParameter As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                            ' 1) ParameterExpressionConnector
                            Dim elmParameterExpressionConnector As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                            ' Connector and operator values are cast with CInt before XmlConvert,
                            ' so each is stored as a plain integer string, such as 0 or 1, rather
                            ' than as a member name.
                            Dim elmParameterExpressionConnectorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterExpressionConnector)))
                            elmParameterExpressionConnector.AppendChild(elmParameterExpressionConnectorn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpressionConnector)
                            ' 2) ParameterExpression
                            Dim elmParameterExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpression")
                            Dim elmParameterExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterExpression)
                            elmParameterExpression.AppendChild(elmParameterExpressionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpression)
                            ' 3) ParameterIsNumeric
                            Dim elmParameterIsNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterIsNumeric")
                            Dim elmParameterIsNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterIsNumeric))
                            elmParameterIsNumeric.AppendChild(elmParameterIsNumericn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterIsNumeric)
                            ' 4) ParameterOperator
                            Dim elmParameterOperator As Xml.XmlElement = QueryDocument.CreateElement("ParameterOperator")
                            Dim elmParameterOperatorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterOperator)))
                            elmParameterOperator.AppendChild(elmParameterOperatorn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterOperator)
                            ' 5) ParameterValueNumeric
                            Dim elmParameterValueNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueNumeric")
                            Dim elmParameterValueNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterValueNumeric))
                            elmParameterValueNumeric.AppendChild(elmParameterValueNumericn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueNumeric)
                            ' 6) ParameterValueExpression
                            Dim elmParameterValueExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueExpression")
                            Dim elmParameterValueExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterValueExpression)
                            elmParameterValueExpression.AppendChild(elmParameterValueExpressionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueExpression)
                            ' 7) ParameterMembersExpresion
                            Dim elmParameterMembersExpresion As Xml.XmlElement = QueryDocument.CreateElement("ParameterMembersExpression")
                            Dim elmParameterMembersExpresionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterMembersExpression)
                            elmParameterMembersExpresion.AppendChild(elmParameterMembersExpresionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterMembersExpresion)

                            elmQueryAxisFunctionParameters.AppendChild(elmQAMenuFunctionParameter)
                        Next
                        elmQAMenuFunction.AppendChild(elmQueryAxisFunctionParameters)
                    End If
                    ' 8) Add Function To parent
                    elmCPLevelInnerFunctions.AppendChild(elmQAMenuFunction)

                Catch ex As Exception
                End Try
                ' This is always attached, so every member saved through this branch has an
                ' InnerFunctions element, possibly empty.
                elmQueryAxisMember.AppendChild(elmCPLevelInnerFunctions)
            ElseIf Not mtmc.ServerObject Is Nothing AndAlso mtmc.ServerObject.GetType() Is GetType(CPMember) AndAlso Not CType(mtmc.ServerObject, CPMember).CPInnerFunction Is Nothing AndAlso CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Function_Member Then
                ' A function member's element takes UniqueName from the CPMember itself, whereas
                ' most options in the final branch take it from TupleMembersUN or from
                ' Parent.UniqueName.
                elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).UniqueName)
                ' Direction holds the option's enum name, so in this branch it is always
                ' ts_Function_Member. Ancestors below carry their own Direction in the same
                ' form.
                elmQueryAxisMember.SetAttribute("Direction", CType(mtmc.ServerObject, CPMember).CPMemberOption.ToString())
                ' The DescendantLevel child is optional and is written only when a descendant
                ' level is set.
                If Not CType(mtmc.ServerObject, CPMember).DescendantLevel Is Nothing Then
                    Dim elmDescendantLevel As Xml.XmlElement = QueryDocument.CreateElement("DescendantLevel")
                    ' Only the level's unique name is saved, in a name attribute; its caption and
                    ' hierarchy are not written for the member's own DescendantLevel, unlike the
                    ' LEVEL_ children of a ts_Level_UN ancestor.
                    elmDescendantLevel.SetAttribute("name", CType(mtmc.ServerObject, CPMember).DescendantLevel.UniqueName)
                    elmQueryAxisMember.AppendChild(elmDescendantLevel)
                End If
                ' Inner function reconstuciton only for OLAP Members
                Dim tmpCPMember As CPMember = CType(mtmc.ServerObject, CPMember)
                ' InnerFunctions is created here, before the ancestor walk, but attached only at
                ' the end of the branch, so where it is created does not decide where it lands
                ' among the member's children.
                Dim elmCPMemberInnerFunctions As Xml.XmlElement = QueryDocument.CreateElement("InnerFunctions")
                ' A member with no ParentCPMember gets neither a CPParentMembers element nor a
                ' synthesized null member; its only children are the optional DescendantLevel and
                ' InnerFunctions.
                If Not CType(mtmc.ServerObject, CPMember).ParentCPMember Is Nothing Then
                    ' This is the same outward walk as for levels, over ParentCPMember, and it
                    ' must also end at a Nothing parent.
                    Dim tmpChildCPMember As CPMember = tmpCPMember.ParentCPMember
                    ' The chain is collected into a fresh local CPMembers, so the list built for
                    ' one member is never mixed into the next member's walk.
                    Dim tmpChildCPMembers As New CPMembers
                    ' This holds the option of the ancestor most recently stepped to, so it
                    ' ends as the farthest ancestor's option. With only one ancestor no step
                    ' is taken. It then keeps its initial value, the nearest ancestor's own
                    ' option, which the check below compares against ts_Null_Member.
                    Dim tmpChildCPMemberOption As CPMember.CPOption = tmpChildCPMember.CPMemberOption
                    ' Example: member M whose only ancestor P has option ts_Null_Member collects
                    ' [P] and adds nothing more; if P has any other option, [P, null] is collected
                    ' and written as null, then P.
                    While Not tmpChildCPMember Is Nothing
                        ' Add receives the chain nearest first, and the write loop below
                        ' reverses it.
                        tmpChildCPMembers.Add(tmpChildCPMember, True)
                        If Not tmpChildCPMember.ParentCPMember Is Nothing Then
                            tmpChildCPMember = tmpChildCPMember.ParentCPMember
                            tmpChildCPMemberOption = tmpChildCPMember.CPMemberOption
                        Else
                            tmpChildCPMember = Nothing
                            ' When the chain runs out, a ts_Null_Member built from this
                            ' member's Parent is added as the farthest entry, unless the
                            ' farthest ancestor already is a null member. The list is written
                            ' backwards, so that null member becomes the first CPParentMember
                            ' in the file. Example: member M with parent P1 and grandparent P2
                            ' (neither a null member) collects [P1, P2, null] and writes null,
                            ' P2, P1.
                            If Not CType(mtmc.ServerObject, CPMember).ParentCPMember Is Nothing AndAlso tmpChildCPMemberOption <> CPMember.CPOption.ts_Null_Member Then
                                ' The null member is built from the saved member's own Parent, not
                                ' from the farthest ancestor, and receives True for both remaining
                                ' constructor arguments; its UniqueName and Caption become the MUN
                                ' and MC values below.
                                Dim newNullMember As New CPMember(CType(mtmc.ServerObject, CPMember).Parent, True, True)
                                ' Setting the option after construction is what routes this entry
                                ' to the ts_Null_Member case of the write loop and gives it that
                                ' option's Direction text.
                                newNullMember.CPMemberOption = CPMember.CPOption.ts_Null_Member
                                ' Added last, the null member has the highest index and is the
                                ' first entry the reversed loop writes.
                                tmpChildCPMembers.Add(newNullMember, True)
                            End If
                        End If
                    End While
                    ' With the null-member rule, this count is at least one whenever the walk ran,
                    ' so each function member with a parent gets a CPParentMembers element.
                    If tmpChildCPMembers.Count > 0 Then
                        ' There is one CPParentMember per ancestor, farthest first. Each has a
                        ' Direction attribute with its option name and children chosen by that
                        ' option.
                        Dim elmCPParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                        ' Index 0, the nearest ancestor, is always written last, so it becomes the
                        ' CPParentMember closest to the member's own InnerFunctions in document
                        ' order.
                        For childrenCount As Integer = tmpChildCPMembers.Count - 1 To 0 Step -1
                            Dim elmCPMemberInnerFunction As Xml.XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                            ' Direction uses the option's ToString, so renaming a CPOption member
                            ' changes the saved Direction text of each ancestor with that option.
                            elmCPMemberInnerFunction.SetAttribute("Direction", tmpChildCPMembers.Item(childrenCount).CPMemberOption.ToString())
                            ' Options not listed here, such as ts_Tuple or ts_Member_UN, get
                            ' only Direction and the DefinitionString that follows.
                            Select Case tmpChildCPMembers.Item(childrenCount).CPMemberOption
                                ' A null member, whether found in the chain or added above, is
                                ' written as its unique name and caption.
                                Case CPMember.CPOption.ts_Null_Member
                                    Dim MUN As XmlElement = QueryDocument.CreateElement("MUN")
                                    ' MUN and MC each store their value in a name attribute on an
                                    ' otherwise empty element, the pattern most children in this
                                    ' loop follow; MojPomak, MojFormat and function entries are
                                    ' the ones that differ.
                                    MUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(MUN)
                                    Dim C As XmlElement = QueryDocument.CreateElement("MC")
                                    C.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Caption)
                                    elmCPMemberInnerFunction.AppendChild(C)
                                ' For this option the base member unique name and caption are
                                ' optional and written only when set. ts_Math_Operation below
                                ' writes all of its fields unconditionally.
                                Case CPMember.CPOption.ts_New_Math_Operation
                                    ' ts_New_Math_Operation starts with the same MUN and MC pair
                                    ' as a null member, so Direction is what tells a reader which
                                    ' of the two an entry is.
                                    Dim MUN As XmlElement = QueryDocument.CreateElement("MUN")
                                    MUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(MUN)
                                    Dim C As XmlElement = QueryDocument.CreateElement("MC")
                                    C.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Caption)
                                    elmCPMemberInnerFunction.AppendChild(C)
                                    ' Only Nothing omits these two elements; any string value,
                                    ' even one without characters, produces the element with that
                                    ' name attribute.
                                    If Not tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName Is Nothing Then
                                        Dim MBMUN As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                        MBMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName)
                                        elmCPMemberInnerFunction.AppendChild(MBMUN)
                                    End If
                                    If Not tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption Is Nothing Then
                                        Dim MBMC As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                        MBMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption)
                                        elmCPMemberInnerFunction.AppendChild(MBMC)
                                    End If
                                ' DescendantLevel and its Heirarchy must be set for this
                                ' option because they are read without checks. This loop has
                                ' no Try, so a missing one throws out of the whole method
                                ' after the emptied list was saved.
                                Case CPMember.CPOption.ts_Level_UN
                                    Dim ELUN As XmlElement = QueryDocument.CreateElement("LEVEL_UN")
                                    ' LEVEL_UN, HIERARCHY_UN and LEVEL_CAPTION all come from the
                                    ' ancestor's DescendantLevel, so they describe that level and
                                    ' its hierarchy rather than the ancestor member itself.
                                    ELUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(ELUN)
                                    Dim EHUN As XmlElement = QueryDocument.CreateElement("HIERARCHY_UN")
                                    EHUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.Heirarchy.UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(EHUN)
                                    Dim ELC As XmlElement = QueryDocument.CreateElement("LEVEL_CAPTION")
                                    ELC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.Caption)
                                    elmCPMemberInnerFunction.AppendChild(ELC)
                                    Dim ELWEX As XmlElement = QueryDocument.CreateElement("LEVEL_WITHEXPRESSION")
                                    ' LEVEL_WITHEXPRESSION takes the ancestor's own
                                    ' WithMemberExpression, not a property of its level.
                                    ELWEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).WithMemberExpression)
                                    elmCPMemberInnerFunction.AppendChild(ELWEX)
                                ' Plain and named sets share one layout. The set's unique name
                                ' comes from TupleMembersUN and its hierarchy from the
                                ' ancestor's own Heirarchy, which must be set.
                                Case CPMember.CPOption.ts_Set, CPMember.CPOption.ts_Named_Set
                                    Dim EUN As XmlElement = QueryDocument.CreateElement("SET_UN")
                                    ' A set ancestor reuses CPMember's tuple fields under SET_
                                    ' names: SET_UN comes from TupleMembersUN and SET_CAPTION from
                                    ' TupleCaption.
                                    EUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleMembersUN)
                                    elmCPMemberInnerFunction.AppendChild(EUN)
                                    Dim EHUN As XmlElement = QueryDocument.CreateElement("HIERARCHY_UN")
                                    ' HIERARCHY_UN uses the same element name as for a level
                                    ' ancestor, but here its value comes from the ancestor's
                                    ' Heirarchy rather than from a level.
                                    EHUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Heirarchy.UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(EHUN)
                                    Dim EC As XmlElement = QueryDocument.CreateElement("SET_CAPTION")
                                    EC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleCaption)
                                    elmCPMemberInnerFunction.AppendChild(EC)
                                    Dim EWEX As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION")
                                    ' SET_WITHEXPRESSION reads WithMemberExpression for an
                                    ' ancestor, while a ts_Set member saved in the final branch
                                    ' writes its SET_WITHEXPRESSION attribute from
                                    ' TupleWithMemberExpression instead.
                                    EWEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).WithMemberExpression)
                                    elmCPMemberInnerFunction.AppendChild(EWEX)
                                    Dim EWEXS As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS")
                                    ' With SET_WITHEXPRESSION_STRINGS, SET_HIERARCHIES and
                                    ' SET_DIMENSIONS added, a set ancestor ends up with seven
                                    ' children before its DefinitionString.
                                    EWEXS.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleWithExpressionPack)
                                    elmCPMemberInnerFunction.AppendChild(EWEXS)
                                    Dim EHN As XmlElement = QueryDocument.CreateElement("SET_HIERARCHIES")
                                    EHN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleHierarchiesUN)
                                    elmCPMemberInnerFunction.AppendChild(EHN)
                                    Dim EDN As XmlElement = QueryDocument.CreateElement("SET_DIMENSIONS")
                                    EDN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleDimensionsUN)
                                    elmCPMemberInnerFunction.AppendChild(EDN)
                                ' This stores both operands of the operation (caption, unique
                                ' name and WITH expression), then the operation type, the user
                                ' format string, the user caption and the solve order.
                                Case CPMember.CPOption.ts_Math_Operation
                                    Dim MBMC As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                    ' A reader walking children by position sees ten entries here,
                                    ' starting with MathBaseMemberCaption, whereas among the Math
                                    ' children of the ts_New_Math_Operation case
                                    ' MathBaseMemberUniqueName comes before MathBaseMemberCaption.
                                    MBMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption)
                                    elmCPMemberInnerFunction.AppendChild(MBMC)
                                    Dim MBMUN As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                    MBMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName)
                                    elmCPMemberInnerFunction.AppendChild(MBMUN)
                                    Dim MBMWITHEX As XmlElement = QueryDocument.CreateElement("MathBaseMemberWithExpression")
                                    MBMWITHEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberWithExpression)
                                    elmCPMemberInnerFunction.AppendChild(MBMWITHEX)
                                    Dim AMC As XmlElement = QueryDocument.CreateElement("MathAddedMemberCaption")
                                    AMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberCaption)
                                    elmCPMemberInnerFunction.AppendChild(AMC)
                                    Dim AMUN As XmlElement = QueryDocument.CreateElement("MathAddedMemberUniqueName")
                                    AMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberUniqueName)
                                    elmCPMemberInnerFunction.AppendChild(AMUN)
                                    Dim AMWITHEX As XmlElement = QueryDocument.CreateElement("MathAddedMemberWithExpression")
                                    AMWITHEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberWithExpression)
                                    elmCPMemberInnerFunction.AppendChild(AMWITHEX)
                                    Dim MOT As XmlElement = QueryDocument.CreateElement("MathOperationType")
                                    ' MathOperationType and MathSolveOrder are passed to
                                    ' SetAttribute as they are, with no XmlConvert call, so their
                                    ' text is whatever conversion to String yields.
                                    MOT.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathOperationType)
                                    elmCPMemberInnerFunction.AppendChild(MOT)
                                    Dim msfu As XmlElement = QueryDocument.CreateElement("MathFormatStringByUser")
                                    msfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathFormatStringByUser)
                                    elmCPMemberInnerFunction.AppendChild(msfu)
                                    Dim mbfu As XmlElement = QueryDocument.CreateElement("MathCaptionByUser")
                                    mbfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathCaptionByUser)
                                    elmCPMemberInnerFunction.AppendChild(mbfu)
                                    Dim mordfu As XmlElement = QueryDocument.CreateElement("MathSolveOrder")
                                    mordfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathSolveOrder)
                                    elmCPMemberInnerFunction.AppendChild(mordfu)
                                ' DescendantLevel must be set for this option because it is
                                ' read without a check.
                                Case CPMember.CPOption.ts_Descendant_Child
                                    Dim elmDescendantLevel As Xml.XmlElement = QueryDocument.CreateElement("DescendantLevel")
                                    ' A ts_Descendant_Child ancestor stores only its level's
                                    ' unique name, in the same DescendantLevel form the member
                                    ' uses for its own descendant level.
                                    elmDescendantLevel.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.UniqueName)
                                    elmCPMemberInnerFunction.AppendChild(elmDescendantLevel)
                                Case CPMember.CPOption.ts_Lag_Member
                                    Dim elmLag As Xml.XmlElement = QueryDocument.CreateElement("Lag")
                                    ' Lag, like MojPomak and MojFormat below, goes through
                                    ' ToString rather than the XmlConvert used for function
                                    ' values, so its text follows ToString's rules.
                                    elmLag.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Lag.ToString)
                                    elmCPMemberInnerFunction.AppendChild(elmLag)
                                ' For an ancestor, MojPomak and MojFormat are child elements
                                ' that carry an attribute of the same name. The other children
                                ' use a "name" attribute, and the member's own time-shift
                                ' values are attributes on the member element.
                                Case CPMember.CPOption.ts_Pomjeranje_Vremena
                                    Dim elmKorekcija As Xml.XmlElement = QueryDocument.CreateElement("MojPomak")
                                    elmKorekcija.SetAttribute("MojPomak", tmpChildCPMembers.Item(childrenCount).MojPomak.ToString)
                                    elmCPMemberInnerFunction.AppendChild(elmKorekcija)
                                    Dim elmFormat As Xml.XmlElement = QueryDocument.CreateElement("MojFormat")
                                    elmFormat.SetAttribute("MojFormat", tmpChildCPMembers.Item(childrenCount).MojFormat.ToString)
                                    elmCPMemberInnerFunction.AppendChild(elmFormat)
                                ' Exit Select leaves this Case without a function entry, but
                                ' the DefinitionString below is still written.
                                Case CPMember.CPOption.ts_Function_Member
                                    ' A function-member ancestor without an inner function still
                                    ' gets its CPParentMember with Direction ts_Function_Member,
                                    ' so Direction alone records what that ancestor was.
                                    If tmpChildCPMembers.Item(childrenCount).CPInnerFunction Is Nothing Then
                                        Exit Select
                                    End If
                                    ' 1) FunctionIsLocal
                                    Dim elmQAMenuFunction As Xml.XmlElement = QueryDocument.CreateElement("InnerFunction")
                                    Dim elmFunctionIsLocal As Xml.XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                                    ' Ancestor function entries are built through
                                    ' tmpChildCPMembers.Item on each access rather than a With
                                    ' block, yet yield the same seven-child layout as the level
                                    ' branch.
                                    Dim element3n As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionIsLocal))
                                    elmFunctionIsLocal.AppendChild(element3n)
                                    elmQAMenuFunction.AppendChild(elmFunctionIsLocal)
                                    ' 2) FunctionItemName
                                    Dim elmFunctionItemName As Xml.XmlElement = QueryDocument.CreateElement("FunctionItemName")
                                    Dim elmFunctionItemNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionItemName)
                                    elmFunctionItemName.AppendChild(elmFunctionItemNamen)
                                    elmQAMenuFunction.AppendChild(elmFunctionItemName)
                                    ' 3) FunctionName
                                    Dim elmFunctionName As Xml.XmlElement = QueryDocument.CreateElement("FunctionName")
                                    Dim elmFunctionNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionName)
                                    elmFunctionName.AppendChild(elmFunctionNamen)
                                    elmQAMenuFunction.AppendChild(elmFunctionName)
                                    ' 4) FunctionStandardOrder
                                    Dim elmFunctionStandardOrder As Xml.XmlElement = QueryDocument.CreateElement("FunctionStandardOrder")
                                    Dim elmFunctionStandardOrdern As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionStandardOrder))
                                    elmFunctionStandardOrder.AppendChild(elmFunctionStandardOrdern)
                                    elmQAMenuFunction.AppendChild(elmFunctionStandardOrder)
                                    ' 5) Expression
                                    Dim elmFunctionExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionExpression")
                                    Dim elmFunctionExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionExpression)
                                    elmFunctionExpression.AppendChild(elmFunctionExpressionn)
                                    elmQAMenuFunction.AppendChild(elmFunctionExpression)
                                    ' 5.1) With Expression
                                    Dim elmFunctionWithExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionWithExpression")
                                    Dim elmFunctionWithExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.WithExpression)
                                    elmFunctionWithExpression.AppendChild(elmFunctionWithExpressionn)
                                    elmQAMenuFunction.AppendChild(elmFunctionWithExpression)
                                    ' 5.1.1) Helper Expression
                                    Dim elmFunctionHelperExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionHelperExpression")
                                    Dim elmFunctionHelperExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionHelperExpression)
                                    elmFunctionHelperExpression.AppendChild(elmFunctionHelperExpressionn)
                                    elmQAMenuFunction.AppendChild(elmFunctionHelperExpression)

                                    ' 6) Parameters
                                    If Not tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters Is Nothing AndAlso tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters.Count > 0 Then
                                        Dim elmQueryAxisFunctionParameters As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                        For Each cpIfp As CPInnerFunctionParameter In tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters
                                            Dim elmQAMenuFunctionParameter As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                            ' 1) ParameterExpressionConnector
                                            Dim elmParameterExpressionConnector As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                            Dim elmParameterExpressionConnectorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterExpressionConnector)))
                                            elmParameterExpressionConnector.AppendChild(elmParameterExpressionConnectorn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpressionConnector)
                                            ' 2) ParameterExpression
                                            Dim elmParameterExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpression")
                                            Dim elmParameterExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterExpression)
                                            elmParameterExpression.AppendChild(elmParameterExpressionn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpression)
                                            ' 3) ParameterIsNumeric
                                            Dim elmParameterIsNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                            Dim elmParameterIsNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterIsNumeric))
                                            elmParameterIsNumeric.AppendChild(elmParameterIsNumericn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterIsNumeric)
                                            ' 4) ParameterOperator
                                            Dim elmParameterOperator As Xml.XmlElement = QueryDocument.CreateElement("ParameterOperator")
                                            Dim elmParameterOperatorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterOperator)))
                                            elmParameterOperator.AppendChild(elmParameterOperatorn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterOperator)
                                            ' 5) ParameterValueNumeric
                                            Dim elmParameterValueNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                            Dim elmParameterValueNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterValueNumeric))
                                            elmParameterValueNumeric.AppendChild(elmParameterValueNumericn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueNumeric)
                                            ' 6) ParameterValueExpression
                                            Dim elmParameterValueExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueExpression")
                                            Dim elmParameterValueExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterValueExpression)
                                            elmParameterValueExpression.AppendChild(elmParameterValueExpressionn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueExpression)
                                            ' 7) ParameterMembersExpresion
                                            Dim elmParameterMembersExpresion As Xml.XmlElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                            Dim elmParameterMembersExpresionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterMembersExpression)
                                            elmParameterMembersExpresion.AppendChild(elmParameterMembersExpresionn)
                                            elmQAMenuFunctionParameter.AppendChild(elmParameterMembersExpresion)

                                            elmQueryAxisFunctionParameters.AppendChild(elmQAMenuFunctionParameter)
                                        Next
                                        ' Inside an ancestor's entry the parameters container
                                        ' follows the seven fixed children, the same position it
                                        ' takes in each InnerFunction written by this method.
                                        elmQAMenuFunction.AppendChild(elmQueryAxisFunctionParameters)
                                    End If
                                    ' An ancestor's function entry goes inside that
                                    ' ancestor's CPParentMember, not into the member's
                                    ' InnerFunctions.
                                    elmCPMemberInnerFunction.AppendChild(elmQAMenuFunction)
                            End Select
                            ' Every ancestor in this branch gets a DefinitionString child. The
                            ' matching loop in the final Else writes none, so a reader has to
                            ' treat this child as optional.
                            Dim elmDefinitionString As XmlElement = QueryDocument.CreateElement("DefinitionString")
                            ' DefinitionString is read from each ancestor, including the null
                            ' member built above, whose value is whatever the CPMember constructor
                            ' left in it.
                            elmDefinitionString.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DefinitionString)
                            elmCPMemberInnerFunction.AppendChild(elmDefinitionString)
                            ' The entry is appended after the Select, so each ancestor yields
                            ' exactly one CPParentMember whatever its option, even when the Select
                            ' added nothing.
                            elmCPParentMembers.AppendChild(elmCPMemberInnerFunction)
                        Next
                        ' CPParentMembers is added before InnerFunctions. The children of a
                        ' function member therefore appear as DescendantLevel (when set), then
                        ' CPParentMembers, then InnerFunctions.
                        elmQueryAxisMember.AppendChild(elmCPParentMembers)
                    End If
                End If
                ' 1) FunctionIsLocal
                Try
                    ' Exit Try skips only the member's own function entry, and InnerFunctions
                    ' is still attached below.
                    If tmpCPMember.CPInnerFunction Is Nothing Then
                        Exit Try
                    End If
                    ' The member's own function is the only possible entry in InnerFunctions
                    ' for this branch, since ancestor functions were written under
                    ' CPParentMembers.
                    Dim elmQAMenuFunction As Xml.XmlElement = QueryDocument.CreateElement("InnerFunction")
                    Dim elmFunctionIsLocal As Xml.XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                    ' The member's own entry repeats the ancestor layout: seven fixed children,
                    ' then a parameters container only when parameters exist.
                    Dim element3n As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpCPMember.CPInnerFunction.FunctionIsLocal))
                    elmFunctionIsLocal.AppendChild(element3n)
                    elmQAMenuFunction.AppendChild(elmFunctionIsLocal)
                    ' 2) FunctionItemName
                    Dim elmFunctionItemName As Xml.XmlElement = QueryDocument.CreateElement("FunctionItemName")
                    Dim elmFunctionItemNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPMember.CPInnerFunction.FunctionItemName)
                    elmFunctionItemName.AppendChild(elmFunctionItemNamen)
                    elmQAMenuFunction.AppendChild(elmFunctionItemName)
                    ' 3) FunctionName
                    Dim elmFunctionName As Xml.XmlElement = QueryDocument.CreateElement("FunctionName")
                    Dim elmFunctionNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPMember.CPInnerFunction.FunctionName)
                    elmFunctionName.AppendChild(elmFunctionNamen)
                    elmQAMenuFunction.AppendChild(elmFunctionName)
                    ' 4) FunctionStandardOrder
                    Dim elmFunctionStandardOrder As Xml.XmlElement = QueryDocument.CreateElement("FunctionStandardOrder")
                    Dim elmFunctionStandardOrdern As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpCPMember.CPInnerFunction.FunctionStandardOrder))
                    elmFunctionStandardOrder.AppendChild(elmFunctionStandardOrdern)
                    elmQAMenuFunction.AppendChild(elmFunctionStandardOrder)
                    ' 5) Expression
                    Dim elmFunctionExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionExpression")
                    Dim elmFunctionExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPMember.CPInnerFunction.FunctionExpression)
                    elmFunctionExpression.AppendChild(elmFunctionExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionExpression)
                    ' 5.1) With Expression
                    Dim elmFunctionWithExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionWithExpression")
                    Dim elmFunctionWithExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPMember.CPInnerFunction.WithExpression)
                    elmFunctionWithExpression.AppendChild(elmFunctionWithExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionWithExpression)
                    ' 5.1.1) Helper Expression
                    Dim elmFunctionHelperExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionHelperExpression")
                    Dim elmFunctionHelperExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpCPMember.CPInnerFunction.FunctionHelperExpression)
                    elmFunctionHelperExpression.AppendChild(elmFunctionHelperExpressionn)
                    elmQAMenuFunction.AppendChild(elmFunctionHelperExpression)
                    ' 6) Parameters
                    If Not tmpCPMember.CPInnerFunction.FunctionParameters Is Nothing AndAlso tmpCPMember.CPInnerFunction.FunctionParameters.Count > 0 Then
                        Dim elmQueryAxisFunctionParameters As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                        For Each cpIfp As CPInnerFunctionParameter In tmpCPMember.CPInnerFunction.FunctionParameters
                            Dim elmQAMenuFunctionParameter As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                            ' 1) ParameterExpressionConnector
                            Dim elmParameterExpressionConnector As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                            Dim elmParameterExpressionConnectorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterExpressionConnector)))
                            elmParameterExpressionConnector.AppendChild(elmParameterExpressionConnectorn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpressionConnector)
                            ' 2) ParameterExpression
                            Dim elmParameterExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpression")
                            Dim elmParameterExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterExpression)
                            elmParameterExpression.AppendChild(elmParameterExpressionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterExpression)
                            ' 3) ParameterIsNumeric
                            Dim elmParameterIsNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterIsNumeric")
                            Dim elmParameterIsNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterIsNumeric))
                            elmParameterIsNumeric.AppendChild(elmParameterIsNumericn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterIsNumeric)
                            ' 4) ParameterOperator
                            Dim elmParameterOperator As Xml.XmlElement = QueryDocument.CreateElement("ParameterOperator")
                            Dim elmParameterOperatorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterOperator)))
                            elmParameterOperator.AppendChild(elmParameterOperatorn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterOperator)
                            ' 5) ParameterValueNumeric
                            Dim elmParameterValueNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueNumeric")
                            Dim elmParameterValueNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterValueNumeric))
                            elmParameterValueNumeric.AppendChild(elmParameterValueNumericn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueNumeric)
                            ' 6) ParameterValueExpression
                            Dim elmParameterValueExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueExpression")
                            Dim elmParameterValueExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterValueExpression)
                            elmParameterValueExpression.AppendChild(elmParameterValueExpressionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterValueExpression)
                            ' 7) ParameterMembersExpresion
                            Dim elmParameterMembersExpresion As Xml.XmlElement = QueryDocument.CreateElement("ParameterMembersExpression")
                            Dim elmParameterMembersExpresionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterMembersExpression)
                            elmParameterMembersExpresion.AppendChild(elmParameterMembersExpresionn)
                            elmQAMenuFunctionParameter.AppendChild(elmParameterMembersExpresion)

                            elmQueryAxisFunctionParameters.AppendChild(elmQAMenuFunctionParameter)
                        Next
                        elmQAMenuFunction.AppendChild(elmQueryAxisFunctionParameters)
                    End If
                    ' 8) Add Function To parent
                    elmCPMemberInnerFunctions.AppendChild(elmQAMenuFunction)
                Catch ex As Exception
                End Try
                ' This is always attached, even when it is empty.
                elmQueryAxisMember.AppendChild(elmCPMemberInnerFunctions)
            Else
                ' Branch 3 covers everything else. A CPMember stores Direction and an
                ' option-specific set of attributes. Any other object, including a CPLevel
                ' without an inner function, stores only the parser object's UniqueName.
                If Not mtmc.ServerObject Is Nothing AndAlso mtmc.ServerObject.GetType() Is GetType(CPMember) Then
                    ' Direction here comes from DeclaredName applied to the option, while the
                    ' function-member branch and each ancestor use the option's ToString; a reader
                    ' sees whatever text each of these returns.
                    elmQueryAxisMember.SetAttribute("Direction", DeclaredName(CType(mtmc.ServerObject, CPMember).CPMemberOption))
                    ' Any option in this branch may carry a DescendantLevel, and it is appended
                    ' before any CPParentMembers, so it is the first child when present.
                    If Not CType(mtmc.ServerObject, CPMember).DescendantLevel Is Nothing Then
                        Dim elmDescendantLevel As Xml.XmlElement = QueryDocument.CreateElement("DescendantLevel")
                        elmDescendantLevel.SetAttribute("name", CType(mtmc.ServerObject, CPMember).DescendantLevel.UniqueName)
                        elmQueryAxisMember.AppendChild(elmDescendantLevel)
                    End If
                    ' 27.01.2014. : Zaglavlje je namjerno prosireno jer je dodan clan Break Line.
                    If CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Tuple Then
                        ' For ts_Tuple, UniqueName and TUPLE_UN both hold TupleMembersUN, so the
                        ' tuple's members appear twice under two attribute names.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("TUPLE_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)

                        ' Tuples also write the ten Math attributes, so this block gives a
                        ' ts_Tuple element sixteen attributes after UniqueName: six TUPLE_ ones
                        ' and ten Math ones.
                        elmQueryAxisMember.SetAttribute("MathBaseMemberCaption", CType(mtmc.ServerObject, CPMember).MathBaseMemberCaption)
                        elmQueryAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(mtmc.ServerObject, CPMember).MathBaseMemberUniqueName)
                        elmQueryAxisMember.SetAttribute("MathBaseMemberWithExpression", CType(mtmc.ServerObject, CPMember).MathBaseMemberWithExpression)

                        elmQueryAxisMember.SetAttribute("MathAddedMemberCaption", CType(mtmc.ServerObject, CPMember).MathAddedMemberCaption)
                        elmQueryAxisMember.SetAttribute("MathAddedMemberUniqueName", CType(mtmc.ServerObject, CPMember).MathAddedMemberUniqueName)
                        elmQueryAxisMember.SetAttribute("MathAddedMemberWithExpression", CType(mtmc.ServerObject, CPMember).MathAddedMemberWithExpression)

                        elmQueryAxisMember.SetAttribute("MathFormatStringByUser", CType(mtmc.ServerObject, CPMember).MathFormatStringByUser)
                        elmQueryAxisMember.SetAttribute("MathCaptionByUser", CType(mtmc.ServerObject, CPMember).MathCaptionByUser)
                        elmQueryAxisMember.SetAttribute("MathSolveOrder", CType(mtmc.ServerObject, CPMember).MathSolveOrder)

                        elmQueryAxisMember.SetAttribute("MathOperationType", CType(mtmc.ServerObject, CPMember).MathOperationType)
                    ElseIf CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Math_Operation OrElse CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.CPOption_Math Then
                        ' ts_Math_Operation and Math (a calculated member made in a list) differ
                        ' from ts_Tuple only in taking UniqueName from the member's own UniqueName
                        ' rather than from TupleMembersUN.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).UniqueName)
                        ' Apart from UniqueName, each attribute in this block matches the ts_Tuple
                        ' block in both name and source property.
                        elmQueryAxisMember.SetAttribute("TUPLE_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("TUPLE_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)

                        elmQueryAxisMember.SetAttribute("MathBaseMemberCaption", CType(mtmc.ServerObject, CPMember).MathBaseMemberCaption)
                        elmQueryAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(mtmc.ServerObject, CPMember).MathBaseMemberUniqueName)
                        elmQueryAxisMember.SetAttribute("MathBaseMemberWithExpression", CType(mtmc.ServerObject, CPMember).MathBaseMemberWithExpression)

                        elmQueryAxisMember.SetAttribute("MathAddedMemberCaption", CType(mtmc.ServerObject, CPMember).MathAddedMemberCaption)
                        elmQueryAxisMember.SetAttribute("MathAddedMemberUniqueName", CType(mtmc.ServerObject, CPMember).MathAddedMemberUniqueName)
                        elmQueryAxisMember.SetAttribute("MathAddedMemberWithExpression", CType(mtmc.ServerObject, CPMember).MathAddedMemberWithExpression)

                        elmQueryAxisMember.SetAttribute("MathFormatStringByUser", CType(mtmc.ServerObject, CPMember).MathFormatStringByUser)
                        elmQueryAxisMember.SetAttribute("MathCaptionByUser", CType(mtmc.ServerObject, CPMember).MathCaptionByUser)
                        elmQueryAxisMember.SetAttribute("MathSolveOrder", CType(mtmc.ServerObject, CPMember).MathSolveOrder)

                        elmQueryAxisMember.SetAttribute("MathOperationType", CType(mtmc.ServerObject, CPMember).MathOperationType)
                    ElseIf CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_New_Math_Operation Then
                        ' ts_New_Math_Operation, ts_SubTotal_Break_Line and ts_Member_UN write
                        ' the same TUPLE_ attributes and none of the Math attributes.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("TUPLE_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)
                    ElseIf CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_SubTotal_Break_Line Then
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("TUPLE_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)
                    ElseIf CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Member_UN Then
                        ' Example: a ts_Member_UN member whose TupleMembersUN is X writes
                        ' UniqueName X and TUPLE_UN X, plus the other five TUPLE_ attributes, and
                        ' no Math attributes.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("TUPLE_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("TUPLE_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)
                    ElseIf CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.ts_Set Then
                        ' Sets use SET_ prefixes instead of TUPLE_, so a reader has to pick
                        ' the attribute names by the Direction value.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        ' ts_Named_Set is not among these ElseIf tests, so a named-set CPMember
                        ' saved in this branch falls to the final Else and takes UniqueName from
                        ' Parent, though the ancestor loops treat both set options alike.
                        elmQueryAxisMember.SetAttribute("SET_CAPTION", CType(mtmc.ServerObject, CPMember).TupleCaption)
                        elmQueryAxisMember.SetAttribute("SET_UN", CType(mtmc.ServerObject, CPMember).TupleMembersUN)
                        elmQueryAxisMember.SetAttribute("SET_HIERARCHIES", CType(mtmc.ServerObject, CPMember).TupleHierarchiesUN)
                        elmQueryAxisMember.SetAttribute("SET_DIMENSIONS", CType(mtmc.ServerObject, CPMember).TupleDimensionsUN)
                        elmQueryAxisMember.SetAttribute("SET_WITHEXPRESSION", CType(mtmc.ServerObject, CPMember).TupleWithMemberExpression)
                        elmQueryAxisMember.SetAttribute("SET_WITHEXPRESSION_STRINGS", CType(mtmc.ServerObject, CPMember).TupleWithExpressionPack)
                    Else
                        ' Any other option, for example ts_Lag_Member or ts_Descendant_Child,
                        ' uses the parent's unique name. Parent must therefore be set for
                        ' those options.
                        elmQueryAxisMember.SetAttribute("UniqueName", CType(mtmc.ServerObject, CPMember).Parent.UniqueName)
                        ' A parallel member keeps the level it was made for (GetMember rebuilds it from these).
                        If CType(mtmc.ServerObject, CPMember).CPMemberOption = CPMember.CPOption.CPOption_Parallel_Member Then
                            ' Only CPOption_Parallel_Member adds Math attributes in this fallback,
                            ' and just the base member's unique name and caption.
                            elmQueryAxisMember.SetAttribute("MathBaseMemberUniqueName", CType(mtmc.ServerObject, CPMember).MathBaseMemberUniqueName)
                            elmQueryAxisMember.SetAttribute("MathBaseMemberCaption", CType(mtmc.ServerObject, CPMember).MathBaseMemberCaption)
                        End If
                    End If
                    ' This is the same ancestor walk and null-member rule as in the
                    ' function-member branch, including the comparison against the nearest
                    ' ancestor's option when there is only one ancestor.
                    If Not CType(mtmc.ServerObject, CPMember).ParentCPMember Is Nothing Then
                        ' This repeats the function-member walk on a fresh list; a change to the
                        ' null-member rule or to the per-option layout has to be made in both
                        ' copies for the two branches to keep writing the same format.
                        Dim tmpCPMember As CPMember = CType(mtmc.ServerObject, CPMember)
                        Dim tmpChildCPMember As CPMember = tmpCPMember.ParentCPMember
                        Dim tmpChildCPMembers As New CPMembers
                        Dim tmpChildCPMemberOption As CPMember.CPOption = tmpChildCPMember.CPMemberOption
                        While Not tmpChildCPMember Is Nothing
                            tmpChildCPMembers.Add(tmpChildCPMember, True)
                            If Not tmpChildCPMember.ParentCPMember Is Nothing Then
                                tmpChildCPMember = tmpChildCPMember.ParentCPMember
                                tmpChildCPMemberOption = tmpChildCPMember.CPMemberOption
                            Else
                                tmpChildCPMember = Nothing
                                If Not tmpCPMember.ParentCPMember Is Nothing AndAlso tmpChildCPMemberOption <> CPMember.CPOption.ts_Null_Member Then
                                    ' As in the function-member branch, the null member comes from
                                    ' the saved member's Parent, here reached through tmpCPMember.
                                    Dim newNullMember As New CPMember(tmpCPMember.Parent, True, True)
                                    newNullMember.CPMemberOption = CPMember.CPOption.ts_Null_Member
                                    tmpChildCPMembers.Add(newNullMember, True)
                                End If
                            End If
                        End While
                        ' As before, the nearest parent is added before any test, so this count is
                        ' at least one and CPParentMembers is written for each member with a
                        ' parent.
                        If tmpChildCPMembers.Count > 0 Then
                            Dim elmCPParentMembers As XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBERS)
                            ' Entries are written farthest first with the same per-option
                            ' children as in the function-member branch, but without a
                            ' DefinitionString child.
                            For childrenCount As Integer = tmpChildCPMembers.Count - 1 To 0 Step -1
                                Dim elmCPMemberInnerFunction As Xml.XmlElement = QueryDocument.CreateElement(CP_PARENT_MEMBER)
                                ' Ancestors keep ToString for Direction in this branch too, even
                                ' though the member's own Direction above came from DeclaredName.
                                elmCPMemberInnerFunction.SetAttribute("Direction", tmpChildCPMembers.Item(childrenCount).CPMemberOption.ToString())
                                Select Case tmpChildCPMembers.Item(childrenCount).CPMemberOption
                                    Case CPMember.CPOption.ts_Null_Member
                                        Dim MUN As XmlElement = QueryDocument.CreateElement("MUN")
                                        MUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(MUN)
                                        Dim C As XmlElement = QueryDocument.CreateElement("MC")
                                        C.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Caption)
                                        elmCPMemberInnerFunction.AppendChild(C)
                                    Case CPMember.CPOption.ts_New_Math_Operation
                                        Dim MUN As XmlElement = QueryDocument.CreateElement("MUN")
                                        MUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(MUN)
                                        Dim C As XmlElement = QueryDocument.CreateElement("MC")
                                        C.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Caption)
                                        elmCPMemberInnerFunction.AppendChild(C)
                                        ' Only a Nothing value suppresses these two optional
                                        ' children, the same rule as in the function-member
                                        ' branch.
                                        If Not tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName Is Nothing Then
                                            Dim MBMUN As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                            MBMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName)
                                            elmCPMemberInnerFunction.AppendChild(MBMUN)
                                        End If
                                        If Not tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption Is Nothing Then
                                            Dim MBMC As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                            MBMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption)
                                            elmCPMemberInnerFunction.AppendChild(MBMC)
                                        End If
                                    ' As in the other branch, DescendantLevel and Heirarchy
                                    ' are read unchecked, and any exception here leaves the
                                    ' method.
                                    Case CPMember.CPOption.ts_Level_UN
                                        Dim ELUN As XmlElement = QueryDocument.CreateElement("LEVEL_UN")
                                        ELUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(ELUN)
                                        Dim EHUN As XmlElement = QueryDocument.CreateElement("HIERARCHY_UN")
                                        EHUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.Heirarchy.UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(EHUN)
                                        Dim ELC As XmlElement = QueryDocument.CreateElement("LEVEL_CAPTION")
                                        ELC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.Caption)
                                        elmCPMemberInnerFunction.AppendChild(ELC)
                                        Dim ELWEX As XmlElement = QueryDocument.CreateElement("LEVEL_WITHEXPRESSION")
                                        ELWEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).WithMemberExpression)
                                        elmCPMemberInnerFunction.AppendChild(ELWEX)
                                    ' Here too the hierarchy comes from the ancestor's own
                                    ' Heirarchy, which must be set.
                                    Case CPMember.CPOption.ts_Set, CPMember.CPOption.ts_Named_Set
                                        Dim EUN As XmlElement = QueryDocument.CreateElement("SET_UN")
                                        EUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleMembersUN)
                                        elmCPMemberInnerFunction.AppendChild(EUN)
                                        Dim EHUN As XmlElement = QueryDocument.CreateElement("HIERARCHY_UN")
                                        EHUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Heirarchy.UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(EHUN)
                                        Dim EC As XmlElement = QueryDocument.CreateElement("SET_CAPTION")
                                        EC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleCaption)
                                        elmCPMemberInnerFunction.AppendChild(EC)
                                        Dim EWEX As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION")
                                        ' SET_WITHEXPRESSION again comes from the ancestor's
                                        ' WithMemberExpression, not from the
                                        ' TupleWithMemberExpression used on a member's own ts_Set
                                        ' element above.
                                        EWEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).WithMemberExpression)
                                        elmCPMemberInnerFunction.AppendChild(EWEX)
                                        Dim EWEXS As XmlElement = QueryDocument.CreateElement("SET_WITHEXPRESSION_STRINGS")
                                        EWEXS.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleWithExpressionPack)
                                        elmCPMemberInnerFunction.AppendChild(EWEXS)
                                        Dim EHN As XmlElement = QueryDocument.CreateElement("SET_HIERARCHIES")
                                        EHN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleHierarchiesUN)
                                        elmCPMemberInnerFunction.AppendChild(EHN)
                                        Dim EDN As XmlElement = QueryDocument.CreateElement("SET_DIMENSIONS")
                                        EDN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).TupleDimensionsUN)
                                        elmCPMemberInnerFunction.AppendChild(EDN)
                                    Case CPMember.CPOption.ts_Math_Operation
                                        ' The ten Math children are written in the same order as
                                        ' in the function-member branch, none of them guarded by a
                                        ' Nothing check.
                                        Dim MBMC As XmlElement = QueryDocument.CreateElement("MathBaseMemberCaption")
                                        MBMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberCaption)
                                        elmCPMemberInnerFunction.AppendChild(MBMC)
                                        Dim MBMUN As XmlElement = QueryDocument.CreateElement("MathBaseMemberUniqueName")
                                        MBMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberUniqueName)
                                        elmCPMemberInnerFunction.AppendChild(MBMUN)
                                        Dim MBMWITHEX As XmlElement = QueryDocument.CreateElement("MathBaseMemberWithExpression")
                                        MBMWITHEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathBaseMemberWithExpression)
                                        elmCPMemberInnerFunction.AppendChild(MBMWITHEX)
                                        Dim AMC As XmlElement = QueryDocument.CreateElement("MathAddedMemberCaption")
                                        AMC.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberCaption)
                                        elmCPMemberInnerFunction.AppendChild(AMC)
                                        Dim AMUN As XmlElement = QueryDocument.CreateElement("MathAddedMemberUniqueName")
                                        AMUN.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberUniqueName)
                                        elmCPMemberInnerFunction.AppendChild(AMUN)
                                        Dim AMWITHEX As XmlElement = QueryDocument.CreateElement("MathAddedMemberWithExpression")
                                        AMWITHEX.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathAddedMemberWithExpression)
                                        elmCPMemberInnerFunction.AppendChild(AMWITHEX)
                                        Dim MOT As XmlElement = QueryDocument.CreateElement("MathOperationType")
                                        MOT.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathOperationType)
                                        elmCPMemberInnerFunction.AppendChild(MOT)
                                        Dim msfu As XmlElement = QueryDocument.CreateElement("MathFormatStringByUser")
                                        msfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathFormatStringByUser)
                                        elmCPMemberInnerFunction.AppendChild(msfu)
                                        Dim mbfu As XmlElement = QueryDocument.CreateElement("MathCaptionByUser")
                                        mbfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathCaptionByUser)
                                        elmCPMemberInnerFunction.AppendChild(mbfu)
                                        Dim mordfu As XmlElement = QueryDocument.CreateElement("MathSolveOrder")
                                        mordfu.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).MathSolveOrder)
                                        elmCPMemberInnerFunction.AppendChild(mordfu)
                                    Case CPMember.CPOption.ts_Descendant_Child
                                        Dim elmDescendantLevel As Xml.XmlElement = QueryDocument.CreateElement("DescendantLevel")
                                        elmDescendantLevel.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).DescendantLevel.UniqueName)
                                        elmCPMemberInnerFunction.AppendChild(elmDescendantLevel)
                                    Case CPMember.CPOption.ts_Lag_Member
                                        Dim elmLag As Xml.XmlElement = QueryDocument.CreateElement("Lag")
                                        elmLag.SetAttribute("name", tmpChildCPMembers.Item(childrenCount).Lag.ToString)
                                        elmCPMemberInnerFunction.AppendChild(elmLag)
                                    Case CPMember.CPOption.ts_Pomjeranje_Vremena
                                        Dim elmKorekcija As Xml.XmlElement = QueryDocument.CreateElement("MojPomak")
                                        elmKorekcija.SetAttribute("MojPomak", tmpChildCPMembers.Item(childrenCount).MojPomak.ToString)
                                        elmCPMemberInnerFunction.AppendChild(elmKorekcija)
                                        Dim elmFormat As Xml.XmlElement = QueryDocument.CreateElement("MojFormat")
                                        elmFormat.SetAttribute("MojFormat", tmpChildCPMembers.Item(childrenCount).MojFormat.ToString)
                                        elmCPMemberInnerFunction.AppendChild(elmFormat)
                                    ' Exit Select leaves this ancestor without a function
                                    ' entry, but its CPParentMember is still attached.
                                    Case CPMember.CPOption.ts_Function_Member
                                        If tmpChildCPMembers.Item(childrenCount).CPInnerFunction Is Nothing Then
                                            Exit Select
                                        End If
                                        ' 1) FunctionIsLocal
                                        Dim elmQAMenuFunction As Xml.XmlElement = QueryDocument.CreateElement("InnerFunction")
                                        Dim elmFunctionIsLocal As Xml.XmlElement = QueryDocument.CreateElement("FunctionIsLocal")
                                        ' Ancestor function entries nest inside their
                                        ' CPParentMember here too; this branch has no
                                        ' InnerFunctions element of its own, so these are the only
                                        ' function entries a member saved here writes.
                                        Dim element3n As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionIsLocal))
                                        elmFunctionIsLocal.AppendChild(element3n)
                                        elmQAMenuFunction.AppendChild(elmFunctionIsLocal)
                                        ' 2) FunctionItemName
                                        Dim elmFunctionItemName As Xml.XmlElement = QueryDocument.CreateElement("FunctionItemName")
                                        Dim elmFunctionItemNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionItemName)
                                        elmFunctionItemName.AppendChild(elmFunctionItemNamen)
                                        elmQAMenuFunction.AppendChild(elmFunctionItemName)
                                        ' 3) FunctionName
                                        Dim elmFunctionName As Xml.XmlElement = QueryDocument.CreateElement("FunctionName")
                                        Dim elmFunctionNamen As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionName)
                                        elmFunctionName.AppendChild(elmFunctionNamen)
                                        elmQAMenuFunction.AppendChild(elmFunctionName)
                                        ' 4) FunctionStandardOrder
                                        Dim elmFunctionStandardOrder As Xml.XmlElement = QueryDocument.CreateElement("FunctionStandardOrder")
                                        Dim elmFunctionStandardOrdern As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionStandardOrder))
                                        elmFunctionStandardOrder.AppendChild(elmFunctionStandardOrdern)
                                        elmQAMenuFunction.AppendChild(elmFunctionStandardOrder)
                                        ' 5) Expression
                                        Dim elmFunctionExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionExpression")
                                        Dim elmFunctionExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionExpression)
                                        elmFunctionExpression.AppendChild(elmFunctionExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionExpression)
                                        ' 5.1) With Expression
                                        Dim elmFunctionWithExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionWithExpression")
                                        Dim elmFunctionWithExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.WithExpression)
                                        elmFunctionWithExpression.AppendChild(elmFunctionWithExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionWithExpression)
                                        ' 5.1.1) Helper Expression
                                        Dim elmFunctionHelperExpression As Xml.XmlElement = QueryDocument.CreateElement("FunctionHelperExpression")
                                        Dim elmFunctionHelperExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionHelperExpression)
                                        elmFunctionHelperExpression.AppendChild(elmFunctionHelperExpressionn)
                                        elmQAMenuFunction.AppendChild(elmFunctionHelperExpression)

                                        ' 6) Parameters
                                        If Not tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters Is Nothing AndAlso tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters.Count > 0 Then
                                            Dim elmQueryAxisFunctionParameters As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameters")
                                            For Each cpIfp As CPInnerFunctionParameter In tmpChildCPMembers.Item(childrenCount).CPInnerFunction.FunctionParameters
                                                Dim elmQAMenuFunctionParameter As Xml.XmlElement = QueryDocument.CreateElement("QueryAxisFunctionParameter")
                                                ' 1) ParameterExpressionConnector
                                                Dim elmParameterExpressionConnector As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpressionConnector")
                                                Dim elmParameterExpressionConnectorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterExpressionConnector)))
                                                elmParameterExpressionConnector.AppendChild(elmParameterExpressionConnectorn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterExpressionConnector)
                                                ' 2) ParameterExpression
                                                Dim elmParameterExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterExpression")
                                                Dim elmParameterExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterExpression)
                                                elmParameterExpression.AppendChild(elmParameterExpressionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterExpression)
                                                ' 3) ParameterIsNumeric
                                                Dim elmParameterIsNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterIsNumeric")
                                                Dim elmParameterIsNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterIsNumeric))
                                                elmParameterIsNumeric.AppendChild(elmParameterIsNumericn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterIsNumeric)
                                                ' 4) ParameterOperator
                                                Dim elmParameterOperator As Xml.XmlElement = QueryDocument.CreateElement("ParameterOperator")
                                                Dim elmParameterOperatorn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(CInt(cpIfp.ParameterOperator)))
                                                elmParameterOperator.AppendChild(elmParameterOperatorn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterOperator)
                                                ' 5) ParameterValueNumeric
                                                Dim elmParameterValueNumeric As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueNumeric")
                                                Dim elmParameterValueNumericn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(XmlConvert.ToString(cpIfp.ParameterValueNumeric))
                                                elmParameterValueNumeric.AppendChild(elmParameterValueNumericn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterValueNumeric)
                                                ' 6) ParameterValueExpression
                                                Dim elmParameterValueExpression As Xml.XmlElement = QueryDocument.CreateElement("ParameterValueExpression")
                                                Dim elmParameterValueExpressionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterValueExpression)
                                                elmParameterValueExpression.AppendChild(elmParameterValueExpressionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterValueExpression)
                                                ' 7) ParameterMembersExpresion
                                                Dim elmParameterMembersExpresion As Xml.XmlElement = QueryDocument.CreateElement("ParameterMembersExpression")
                                                Dim elmParameterMembersExpresionn As Xml.XmlCDataSection = QueryDocument.CreateCDataSection(cpIfp.ParameterMembersExpression)
                                                elmParameterMembersExpresion.AppendChild(elmParameterMembersExpresionn)
                                                elmQAMenuFunctionParameter.AppendChild(elmParameterMembersExpresion)

                                                elmQueryAxisFunctionParameters.AppendChild(elmQAMenuFunctionParameter)
                                            Next
                                            elmQAMenuFunction.AppendChild(elmQueryAxisFunctionParameters)
                                        End If
                                        elmCPMemberInnerFunction.AppendChild(elmQAMenuFunction)
                                End Select
                                ' With no DefinitionString step, each CPParentMember here ends
                                ' with its option-specific children, and an option outside the
                                ' Select leaves it with Direction only.
                                elmCPParentMembers.AppendChild(elmCPMemberInnerFunction)
                            Next
                            ' CPParentMembers is the last child this branch adds, after the
                            ' optional DescendantLevel.
                            elmQueryAxisMember.AppendChild(elmCPParentMembers)
                        End If
                    End If
                Else
                    ' This is also the path for LocalCalculatedMember, LocalCalculatedSet and
                    ' NamedSet, whose specific attributes were already written above.
                    elmQueryAxisMember.SetAttribute("UniqueName", mtmc.UniqueName)
                End If
            End If

            ' This is called for every member after all branch-specific attributes and
            ' children are set, and before the element joins the list.
            PrepareTimeMembers(mtmc, elmQueryAxisMember)

            ' Members are appended in cached order, so the file order matches MyParserObjects
            ' minus any Nothing clones.
            elmQueryAxisMembers.AppendChild(elmQueryAxisMember)
        Next
        ' The second save writes the rebuilt list and replaces the emptied state written by
        ' the first save.
        QueryDocument.Save(ItemFile)
    End Sub

#End Region

#Region "Methods : Properties"

#End Region

#Region "EventHandlers"

#End Region

End Class
