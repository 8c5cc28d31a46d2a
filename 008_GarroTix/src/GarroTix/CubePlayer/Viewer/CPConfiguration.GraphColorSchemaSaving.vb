' Adds and removes named graph color schemas in the shared configuration XML document, then writes
' the whole document back to mvarConfigurationFileName after each change. Each schema is a
' CP_GRAPH_SCHEMA element under one container element, mvarGraphColorSchemas. Both methods create
' that container under mvarConfigurationRootNode if it is still Nothing, so either one may be
' called first. The save path writes the schema's ItemName and each color as CDATA text, with
' colors stored as decimal OLE integers. The delete path finds a schema by reading that ItemName
' CDATA back and comparing it without regard to case, and both methods report every failure only
' as a False return value.
Imports System.Drawing
Imports System.Xml

Imports Garrotix.Orion.Core

Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Applications
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common

Imports Microsoft.AnalysisServices.AdomdClient

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class CPConfiguration

#Region "Graph Color Schemas"
        ''' <summary>
        ''' Removes the first CP_GRAPH_SCHEMA element whose ItemName CDATA matches MySchema.ItemName
        ''' ignoring case, saves the file, then removes MySchema from the client's
        ''' QueryGraphColorSchemas list. Returns True only when a node was found and all three steps
        ''' finished. An empty name, a missing or empty container, no match, or any exception gives
        ''' False. When several elements share a name, as repeated saves can produce, one call
        ''' removes only the first of them in document order.
        ''' </summary>
        Friend Function DeleteGraphColorSchema(ByVal MySchema As QueryGraphColorSchema) As Boolean
            ' Any exception lands in the outer Catch and becomes False, including a
            ' NullReferenceException from a Nothing ItemName or from FormMain.MainForm.
            Try
                'Check for empty value
                If MySchema.ItemName.Equals(String.Empty) Then Return False

                ' With no container there is nothing to delete, but the container is still created
                ' and attached in memory. It is not saved here, so it reaches the file only when
                ' the document is next saved.
                If mvarGraphColorSchemas Is Nothing Then
                    mvarGraphColorSchemas = mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMAS)
                    mvarConfigurationRootNode.AppendChild(mvarGraphColorSchemas)
                    Return False
                Else
                    ' An existing container with no children cannot hold a match, so the method
                    ' returns before scanning.
                    If mvarGraphColorSchemas.ChildNodes Is Nothing Then
                        Return False
                    Else
                        If mvarGraphColorSchemas.ChildNodes.Count <= 0 Then Return False
                    End If
                End If

                ' Declared outside the loop because, after Exit For, the loop variable still
                ' refers to the matched element, and RemoveChild below receives that reference.
                Dim GraphColorSchemaNode As XmlNode = Nothing
                Dim SchemaItemNameNode As XmlNode

                ' Holds the ItemName text of the element being examined. It is reset to "" for
                ' every ItemName, so a value left over from an earlier element can never produce a
                ' match.
                Dim ChildNodeTextValue As String
                Dim GraphSchemaItemNameCData As XmlCDataSection

                ' Set once a match is found. It is both the search result and the signal that
                ' stops the outer loop.
                Dim SchemaExists As Boolean = False

                ' Enumerating the container visits its direct child nodes in document order, so
                ' the first matching schema wins. The loop body does not change the container;
                ' removal happens only after the loop ends.
                For Each GraphColorSchemaNode In mvarGraphColorSchemas

                    ' Child nodes with any other name are skipped, but each one still becomes the
                    ' current loop value while it is visited.
                    If GraphColorSchemaNode.Name = CP_GRAPH_SCHEMA Then

                        'Must not be empty
                        If GraphColorSchemaNode.ChildNodes IsNot Nothing Then
                            If GraphColorSchemaNode.ChildNodes.Count > 0 Then

                                '----------------------------------------------
                                'Check if schema already exists
                                '----------------------------------------------
                                For Each SchemaItemNameNode In GraphColorSchemaNode.ChildNodes
                                    ' Only an ItemName child supplies the name. BackgroundColor,
                                    ' PlotAreaColor and the DataPoint elements are ignored during
                                    ' the search.
                                    If SchemaItemNameNode.Name = "ItemName" Then

                                        ChildNodeTextValue = ""

                                        ' This inner Try serves as an early exit: Exit Try jumps
                                        ' past the read when ItemName has no children, which
                                        ' leaves the text empty so the element cannot match.
                                        ' Errors while reading are also swallowed here, so one
                                        ' malformed schema does not stop the search through the
                                        ' rest.
                                        Try

                                            If SchemaItemNameNode.ChildNodes Is Nothing Then Exit Try
                                            If SchemaItemNameNode.ChildNodes.Count <= 0 Then Exit Try

                                            ' Only a CDATA first child is read, which is the form
                                            ' SaveGraphColorSchema writes. An ItemName stored as
                                            ' plain text, or with its CDATA in a later position,
                                            ' is treated as unnamed and never matches.
                                            If SchemaItemNameNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then

                                                GraphSchemaItemNameCData = CType(SchemaItemNameNode.ChildNodes(0), XmlCDataSection)

                                                ' An empty CDATA leaves ChildNodeTextValue at "",
                                                ' which the next check treats as having no name.
                                                If Not GraphSchemaItemNameCData.Value.Equals(String.Empty) Then
                                                    ChildNodeTextValue = GraphSchemaItemNameCData.Value
                                                End If

                                            End If

                                        Catch ex As Exception
                                        End Try

                                        ' A match needs a non-empty stored name, so an element
                                        ' whose ItemName could not be read is never removed by
                                        ' this method.
                                        If Not ChildNodeTextValue = "" Then
                                            ' Both sides are upper-cased with the current culture,
                                            ' so a stored "Sales Blue" matches a request for
                                            ' "SALES BLUE" or "sales blue". Spaces are not
                                            ' trimmed, so "Sales Blue " with a trailing space does
                                            ' not match.
                                            If MySchema.ItemName.ToUpper.Equals(ChildNodeTextValue.ToUpper) Then
                                                SchemaExists = True
                                                ' This leaves only the inner ItemName loop. The
                                                ' check after the inner loop leaves the outer loop
                                                ' while GraphColorSchemaNode still points at the
                                                ' match.
                                                Exit For
                                            End If
                                        End If

                                    End If
                                Next

                            End If
                        End If

                    End If

                    ' Without this exit the outer loop would move on, and GraphColorSchemaNode
                    ' would end on a later sibling, which RemoveChild would then delete instead.
                    If SchemaExists Then Exit For

                Next

                ' When nothing matched, both the document and the client list stay as they were.
                If Not SchemaExists Then Return False
                ' Checks the loop variable before it is passed to RemoveChild.
                If GraphColorSchemaNode Is Nothing Then Return False

                ' Removes the whole schema element from the in-memory document, together with its
                ' ItemName and all its color children.
                mvarGraphColorSchemas.RemoveChild(GraphColorSchemaNode)
                ' Writes the entire configuration document, not just the schema section. If Save
                ' throws, the node is already gone from memory while the client list still holds
                ' MySchema, and the method returns False.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)

                ' Removes the passed instance from the client's in-memory collection. Which entry
                ' is removed depends on that collection's own Remove, not on the XML match found
                ' above.
                FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Remove(MySchema)

                ' Reached only after the XML removal, the file save and the list removal have all
                ' run.
                Return True

            Catch ex As Exception
                ' Errors are neither rethrown nor logged, so the caller sees only False and cannot
                ' tell a missing schema from a failed save.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Appends a new CP_GRAPH_SCHEMA element for MySchema and writes the file. It does not
        ''' check for an existing schema with the same name, so saving "Sales Blue" twice leaves two
        ''' elements, and DeleteGraphColorSchema then removes only the first. Returns False for an
        ''' empty name or on any exception, and True once the file is saved. The client's
        ''' QueryGraphColorSchemas list is not changed here, whereas the delete path does remove
        ''' from it.
        ''' </summary>
        Friend Function SaveGraphColorSchema(ByVal MySchema As QueryGraphColorSchema) As Boolean
            ' Reused for every color: it holds the decimal text of one OLE color value before that
            ' text is wrapped in CDATA.
            Dim strGraphSchemaValue As String
            Dim GraphSchemaNode As XmlElement
            ' Reused for the current child element. Each block replaces it with the next element,
            ' so the order of the children in the file follows the order of the blocks.
            Dim GraphSchemaItemNode As XmlElement
            Dim GraphSchemaItemValueCData As XmlCDataSection

            ' A Nothing ItemName throws on Equals and ends in the Catch as False, just as an empty
            ' name returns False. In both cases no element is added.
            Try
                'Check for empty value
                If MySchema.ItemName.Equals(String.Empty) Then Return False

                ' The container is created here in the same way as in the delete path, and here it
                ' is saved together with the first schema.
                If mvarGraphColorSchemas Is Nothing Then
                    mvarGraphColorSchemas = mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMAS)
                    mvarConfigurationRootNode.AppendChild(mvarGraphColorSchemas)
                End If

                'Generate new solution node
                GraphSchemaNode = mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMA)
                ' The schema element is attached before its children are built. If a later step
                ' throws, the partial element stays in the in-memory document without being saved
                ' here, and any later save of the document would write it.
                mvarGraphColorSchemas.AppendChild(GraphSchemaNode)

                '----------------------------------------------------------------------------

                'ItemName
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("ItemName")
                ' Element names are case-sensitive in XML, and "ItemName" must match exactly the
                ' name DeleteGraphColorSchema looks for.
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'ItemName data
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(MySchema.ItemName)
                ' The name is stored as a CDATA section that is the first and only child of
                ' ItemName, which is the form the delete search requires.
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'BackgroundColor
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("BackgroundColor")
                ' The child order is fixed: ItemName, BackgroundColor, PlotAreaColor, then
                ' DataPoint1Color through DataPoint50Color, which gives 53 children per schema.
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'BackgroundColor data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.BackgroundColor))
                ' ColorTranslator.ToOle packs an ordinary color as R + G*256 + B*65536 and drops
                ' alpha, so pure red (255,0,0) becomes 255. XmlConvert.ToString then writes "255"
                ' as culture-independent digits with no separators.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                ' Every color value is stored as CDATA text inside its own element, never as an
                ' attribute.
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'PlotAreaColor
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("PlotAreaColor")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'PlotAreaColor data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.PlotAreaColor))
                ' For example, pure blue (0,0,255) gives 255*65536 = 16711680, so the stored
                ' number holds blue in its highest byte, then green, then red.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint1Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint1Color")
                ' Data point elements are numbered from 1, so DataPoint1Color is the first and no
                ' DataPoint0Color is written.
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint1Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint1Color))
                ' For example, dark green (0,128,0) gives 128*256 = 32768.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint2Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint2Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint2Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint2Color))
                ' White (255,255,255) gives 255 + 65280 + 16711680 = 16777215, the largest value
                ' an ordinary RGB color can produce here.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint3Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint3Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint3Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint3Color))
                ' Because alpha is dropped, a half-transparent red ARGB(128,255,0,0) is stored as
                ' 255, the same as opaque red, and its transparency is not recorded in the file.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint4Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint4Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint4Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint4Color))
                ' A system color such as SystemColors.Window is turned by ToOle into a
                ' system-color reference with the top bit set, so its text is a negative number
                ' rather than an RGB value.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint5Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint5Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint5Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint5Color))
                ' Black (0,0,0) is stored as "0".
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint6Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint6Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint6Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint6Color))
                ' The properties are read one at a time in block order. If any getter throws, the
                ' children built so far stay attached to the new schema element in memory.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint7Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint7Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint7Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint7Color))
                ' For example, yellow (255,255,0) gives 255 + 255*256 = 65535.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint8Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint8Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint8Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint8Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint9Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint9Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint9Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint9Color))
                ' Each channel has a fixed weight: (1,0,0) gives 1, (0,1,0) gives 256 and (0,0,1)
                ' gives 65536, so (1,1,1) is stored as 65793.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint10Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint10Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint10Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint10Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint11Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint11Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint11Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint11Color))
                ' For example, cyan (0,255,255) gives 65280 + 16711680 = 16776960.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint12Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint12Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint12Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint12Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint13Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint13Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint13Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint13Color))
                ' For example, magenta (255,0,255) gives 255 + 16711680 = 16711935.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint14Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint14Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint14Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint14Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint15Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint15Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint15Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint15Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint16Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint16Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint16Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint16Color))
                ' A named non-system color such as Color.Red is encoded from its RGB in the same
                ' way as Color.FromArgb(255,0,0), so both are stored as 255.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint17Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint17Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint17Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint17Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint18Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint18Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint18Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint18Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint19Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint19Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint19Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint19Color))
                ' For example, mid gray (128,128,128) gives 128 + 32768 + 8388608 = 8421504.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint20Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint20Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint20Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint20Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint21Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint21Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint21Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint21Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint22Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint22Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint22Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint22Color))
                ' The CDATA node is created by the document and becomes part of the tree only once
                ' it is appended to its element.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint23Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint23Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint23Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint23Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint24Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint24Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint24Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint24Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint25Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint25Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint25Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint25Color))
                ' For example, (10,20,30) gives 10 + 5120 + 1966080 = 1971210.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint26Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint26Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint26Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint26Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint27Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint27Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint27Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint27Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint28Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint28Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint28Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint28Color))
                ' Another color can be added with one more block of the same three steps.
                ' DeleteGraphColorSchema needs no change for that, because it reads only ItemName.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint29Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint29Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint29Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint29Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint30Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint30Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint30Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint30Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint31Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint31Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint31Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint31Color))
                ' For example, orange (255,165,0) gives 255 + 42240 = 42495.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint32Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint32Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint32Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint32Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint33Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint33Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint33Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint33Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint34Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint34Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint34Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint34Color))
                ' Renaming any color element here changes only what the file contains. Deletion is
                ' unaffected, because it matches on ItemName alone.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint35Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint35Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint35Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint35Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint36Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint36Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint36Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint36Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint37Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint37Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint37Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint37Color))
                ' Ordinary colors therefore fall in the range 0 to 16777215, while system colors
                ' come out as negative values.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint38Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint38Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint38Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint38Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint39Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint39Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint39Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint39Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint40Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint40Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint40Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint40Color))
                ' Each data point element receives exactly one CDATA child, holding the text of
                ' that single value.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint41Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint41Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint41Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint41Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint42Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint42Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint42Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint42Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint43Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint43Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint43Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint43Color))
                ' For example, (0,0,128) gives 128*65536 = 8388608.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint44Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint44Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint44Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint44Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint45Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint45Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint45Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint45Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint46Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint46Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint46Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint46Color))
                ' Only the value changes between blocks; the element name, the CDATA wrapping and
                ' the append order follow the same pattern for every color.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint47Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint47Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint47Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint47Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint48Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint48Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint48Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint48Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint49Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint49Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint49Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint49Color))
                ' For example, (200,0,0) is stored as "200", because only the red channel
                ' contributes.
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                '----------------------------------------------------------------------------

                'DataPoint50Color
                GraphSchemaItemNode = mvarConfigurationDocument.CreateElement("DataPoint50Color")
                GraphSchemaNode.AppendChild(GraphSchemaItemNode)

                'DataPoint50Color data
                strGraphSchemaValue = XmlConvert.ToString(ColorTranslator.ToOle(MySchema.DataPoint50Color))
                GraphSchemaItemValueCData = mvarConfigurationDocument.CreateCDataSection(strGraphSchemaValue)
                ' This append completes the 53rd and last child of the schema element.
                GraphSchemaItemNode.AppendChild(GraphSchemaItemValueCData)

                ' The file is written only here, after all 53 children are in place, so an
                ' exception before this point leaves the file unchanged. If Save itself throws,
                ' the new element stays in memory and the method returns False.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)

                ' True means the new element is both in memory and in the saved file.
                Return True

            Catch ex As Exception
                ' As in the delete path, the exception is discarded, and a failed save cannot be
                ' told apart from an empty name.
                Return False
            End Try

        End Function
#End Region


    End Class
End Namespace
