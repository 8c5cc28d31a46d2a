' Turns an XML fragment describing a graph colour schema into a QueryGraphColorSchema, and stores
' the fragment in the configuration document along the way. The fragment is wrapped in a new
' GraphSchema element under a container element that is created on first use. The document is
' saved to the configuration file, and then each child element is matched by name to the schema's
' item name or to one of its background, plot-area or fifty data-point colours. A schema is
' returned and registered with the main form's solution client only when it ends up with a
' non-empty item name. Every other outcome, including any caught exception, yields Nothing.
Imports System.Xml
Imports GarroTix.CP3.Expressions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports Microsoft.AnalysisServices


Imports GarroTix.Connectors.MSOlap80.AdomdInterop.AdomdCP2Utils
Imports GarroTix.Connectors.MSOlap80
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.General
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Orion.Core
Imports GarroTix.WinForms
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class CPConfiguration


#Region "CONST"
    ''' <summary>
    ''' Element name for each single schema wrapper; the container that holds all wrappers is
    ''' created under a separate name constant.
    ''' </summary>
    Private Const CP_GRAPH_SCHEMA As String = "GraphSchema"
#End Region


#Region "Private Members"

    ''' <summary>
    ''' Container element under the configuration root that collects the GraphSchema wrappers. It
    ''' stays Nothing until this method first creates and attaches it, and later calls then append
    ''' into that same element.
    ''' </summary>
    Private mvarGraphColorSchemas As XmlElement

#End Region


#Region "Public Fuctions"
    ''' <summary>
    ''' MyInnerXml is parsed as the content of a new wrapper element, so it must be well-formed XML
    ''' content (sibling elements, not a full document with a declaration). Malformed input makes
    ''' the InnerXml assignment throw; that exception is caught and the method returns Nothing, but
    ''' the wrapper has already been appended to the in-memory document by then.
    ''' </summary>
    Friend Function GetSchemabyInnerXml(ByVal MyInnerXml As String) As QueryGraphColorSchema

        ' Result holder; it is returned only after the item-name check at the end, and every other
        ' exit from the method returns Nothing instead.
        Dim _QueryGraphColorSchema As QueryGraphColorSchema = Nothing

        Try

            ' The field alone decides whether the container exists, so the first schema added
            ' through this method also builds and attaches the container.
            If mvarGraphColorSchemas Is Nothing Then
                mvarGraphColorSchemas = mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMAS)
                ' Hanging the container directly under the configuration root means it is written
                ' out with the rest of the file by the save below.
                mvarConfigurationRootNode.AppendChild(mvarGraphColorSchemas)
            End If

            ' Each call adds a new wrapper rather than replacing an existing one, so importing the
            ' same fragment twice leaves two GraphSchema elements in the document and in the saved
            ' file.
            Dim _ItemCollectionRoot As XmlElement = Me.mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMA)
            mvarGraphColorSchemas.AppendChild(_ItemCollectionRoot)

            ' Assigning InnerXml replaces the wrapper's content with the parsed fragment; a parse
            ' error throws here, before the save on the next line runs.
            _ItemCollectionRoot.InnerXml = MyInnerXml
            ' The save happens before any validation, so a fragment that later yields Nothing is
            ' still written to the configuration file. This covers a fragment with no children, no
            ' ItemName element, or an empty name.
            Me.mvarConfigurationDocument.Save(Me.mvarConfigurationFileName)


            If _ItemCollectionRoot.ChildNodes Is Nothing Then
                Return Nothing
            End If

            ' An empty MyInnerXml string leaves the wrapper with no child nodes and ends here with
            ' Nothing, after the empty wrapper has been saved.
            If _ItemCollectionRoot.ChildNodes.Count <= 0 Then
                Return Nothing
            End If

            ' Starts from a fresh schema; any colour whose element is absent or cannot be read
            ' keeps whatever value the QueryGraphColorSchema constructor gives it.
            _QueryGraphColorSchema = New QueryGraphColorSchema
            ' An empty item name is the marker tested at the end. Unless an ItemName element with
            ' non-empty CDATA text replaces it, the schema is discarded.
            _QueryGraphColorSchema.ItemName = String.Empty
            ' Every schema built from XML by this method is flagged as user defined, whatever the
            ' fragment contains.
            _QueryGraphColorSchema.IsUserDefined = True


            ' Children are handled in document order. If the same element name appears twice, the
            ' later value overwrites the earlier one. Nodes whose name matches no Case, such as
            ' comment nodes (named #comment), fall through without effect.
            For Each _Node As XmlNode In _ItemCollectionRoot.ChildNodes

                ' Matching uses the node's full qualified name, so a prefixed element such as
                ' x:ItemName matches no Case and is ignored.
                Dim _CategoryName As String = _Node.Name

                ' Declared with an initializer inside the loop, so it starts as False for every
                ' node. Each colour Case reads it after GetColorByNode returns and assigns the
                ' colour only when it is True; otherwise the property keeps its previous value.
                Dim _ColorByNodeSuccessfull As Boolean = False
                Select Case _CategoryName

                    Case "ItemName"

                        ' An ItemName element with no content at all aborts the whole conversion
                        ' with Nothing and discards any colours already read, rather than just
                        ' skipping the name.
                        If _Node.ChildNodes Is Nothing Then
                            Return Nothing
                        End If

                        If _Node.ChildNodes.Count <= 0 Then
                            Return Nothing
                        End If

                        ' Only a CDATA section as the very first child is accepted. Plain text
                        ' content such as <ItemName>Ocean</ItemName> gives a text node instead, so
                        ' the name stays empty and the schema is rejected at the end. The test
                        ' compares the exact runtime type, not a subclass relation.
                        If _Node.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            Dim _ItemNameNode As XmlCDataSection = CType(_Node.ChildNodes(0), XmlCDataSection)
                            ' An empty CDATA section leaves the name empty, which has the same
                            ' effect as having no name element.
                            If Not _ItemNameNode.Value.Equals(String.Empty) Then
                                _QueryGraphColorSchema.ItemName = _ItemNameNode.Value
                            End If
                        End If
                    ' Every colour Case follows this same pattern: the element name picks one
                    ' schema property, and GetColorByNode decides how the node's content becomes a
                    ' Color.
                    Case "BackgroundColor"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.BackgroundColor = _NewColor
                        End If

                    Case "PlotAreaColor"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.PlotAreaColor = _NewColor
                        End If

                    ' Data-point colours run from DataPoint1Color to DataPoint50Color. A name
                    ' outside that range, such as DataPoint51Color, matches no Case and is
                    ' silently ignored. Supporting more points needs a new Case here and the
                    ' matching property on QueryGraphColorSchema.
                    Case "DataPoint1Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint1Color = _NewColor
                        End If
                    Case "DataPoint2Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint2Color = _NewColor
                        End If
                    Case "DataPoint3Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint3Color = _NewColor
                        End If
                    Case "DataPoint4Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint4Color = _NewColor
                        End If
                    Case "DataPoint5Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint5Color = _NewColor
                        End If
                    Case "DataPoint6Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint6Color = _NewColor
                        End If
                    Case "DataPoint7Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint7Color = _NewColor
                        End If
                    Case "DataPoint8Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint8Color = _NewColor
                        End If
                    Case "DataPoint9Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint9Color = _NewColor
                        End If
                    Case "DataPoint10Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint10Color = _NewColor
                        End If
                    Case "DataPoint11Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint11Color = _NewColor
                        End If
                    Case "DataPoint12Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint12Color = _NewColor
                        End If
                    Case "DataPoint13Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint13Color = _NewColor
                        End If
                    Case "DataPoint14Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint14Color = _NewColor
                        End If
                    Case "DataPoint15Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint15Color = _NewColor
                        End If
                    Case "DataPoint16Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint16Color = _NewColor
                        End If
                    Case "DataPoint17Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint17Color = _NewColor
                        End If
                    Case "DataPoint18Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint18Color = _NewColor
                        End If
                    Case "DataPoint19Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint19Color = _NewColor
                        End If
                    Case "DataPoint20Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint20Color = _NewColor
                        End If
                    Case "DataPoint21Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint21Color = _NewColor
                        End If
                    Case "DataPoint22Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint22Color = _NewColor
                        End If
                    Case "DataPoint23Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint23Color = _NewColor
                        End If
                    Case "DataPoint24Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint24Color = _NewColor
                        End If
                    Case "DataPoint25Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint25Color = _NewColor
                        End If
                    Case "DataPoint26Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint26Color = _NewColor
                        End If
                    Case "DataPoint27Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint27Color = _NewColor
                        End If
                    Case "DataPoint28Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint28Color = _NewColor
                        End If
                    Case "DataPoint29Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint29Color = _NewColor
                        End If
                    Case "DataPoint30Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint30Color = _NewColor
                        End If
                    Case "DataPoint31Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint31Color = _NewColor
                        End If
                    Case "DataPoint32Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint32Color = _NewColor
                        End If
                    Case "DataPoint33Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint33Color = _NewColor
                        End If
                    Case "DataPoint34Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint34Color = _NewColor
                        End If
                    Case "DataPoint35Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint35Color = _NewColor
                        End If
                    Case "DataPoint36Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint36Color = _NewColor
                        End If
                    Case "DataPoint37Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint37Color = _NewColor
                        End If
                    Case "DataPoint38Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint38Color = _NewColor
                        End If
                    Case "DataPoint39Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint39Color = _NewColor
                        End If
                    Case "DataPoint40Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint40Color = _NewColor
                        End If
                    Case "DataPoint41Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint41Color = _NewColor
                        End If
                    Case "DataPoint42Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint42Color = _NewColor
                        End If
                    Case "DataPoint43Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint43Color = _NewColor
                        End If
                    Case "DataPoint44Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint44Color = _NewColor
                        End If
                    Case "DataPoint45Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint45Color = _NewColor
                        End If
                    Case "DataPoint46Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint46Color = _NewColor
                        End If
                    Case "DataPoint47Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint47Color = _NewColor
                        End If
                    Case "DataPoint48Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint48Color = _NewColor
                        End If
                    Case "DataPoint49Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint49Color = _NewColor
                        End If
                    Case "DataPoint50Color"
                        Dim _NewColor As Color = GetColorByNode(_Node, _ColorByNodeSuccessfull)

                        If _ColorByNodeSuccessfull Then
                            _QueryGraphColorSchema.DataPoint50Color = _NewColor
                        End If

                End Select
            Next

            ' Example: a fragment with <ItemName><![CDATA[Ocean]]></ItemName> plus a
            ' DataPoint3Color element gives a schema named Ocean with only DataPoint3Color taken
            ' from the XML, and that schema is returned. The same fragment without the ItemName
            ' element skips this block and returns Nothing, even though its wrapper was already
            ' saved.
            If Not _QueryGraphColorSchema.ItemName.Equals(String.Empty) Then
                ' Nothing here checks the collection for an existing schema with the same name, so
                ' repeated calls add duplicates. If the main form or its solution client is not
                ' available, the resulting exception is caught below and Nothing is returned.
                FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Add(_QueryGraphColorSchema)
                Return _QueryGraphColorSchema
            End If

        Catch _ex As Exception

        End Try

        ' Reached after a swallowed exception or when the item name stayed empty; callers cannot
        ' tell these cases apart. Any wrapper element already appended or saved is not removed on
        ' either path.
        Return Nothing
    End Function


#End Region

End Class
End Namespace
