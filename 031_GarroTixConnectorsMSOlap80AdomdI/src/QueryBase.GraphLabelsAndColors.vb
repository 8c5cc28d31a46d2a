' Exposes a query's graph-style flags, chart colour schema, last measure, comments, 2D graph
' settings and measure styles as members backed by elements under mvarItemRoot in QueryDocument.
' Yes/no flags live in a "value" attribute, and text values live in a CDATA section that is the
' element's first child. Each setter that changes the document saves the whole document to
' mvarItemFile straight away. When an element field is Nothing, its getter returns a default
' instead of failing. IsMeasureStyleDefined parses the QueryMeasuresStyles section into the
' mvarQueryMeasureStyles cache, and QueryMeasureStyles hands out that cache.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.V3
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports System.Xml
Imports GarroTix.Utility

Partial Public Class QueryBase
    Inherits BaseObject
    Implements IQueryStatistics
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryGraphStyle


#Region " Protected Members "

    'item show inverted header, footer

    'item show labels header and footer

    'item show legend header and footer

    'item outline header and footer

    'item show stacked

    ' last measuree 

#End Region

#Region " Properties - Public "

    ''' <summary>
    ''' Every flag getter here follows the same rules: a missing element, no attributes, a blank
    ''' value, or a first attribute not named "value" all read as False. Only the first attribute is
    ''' examined, so if another attribute comes before "value", the flag reads False even after it
    ''' has been set.
    ''' </summary>
    Public Property ShowInverted() As Boolean Implements IQueryGraphStyle.ShowInverted
        Get
            If mvarShowInverted Is Nothing Then Return False
            If mvarShowInverted.Attributes.Count <= 0 Then Return False
            If mvarShowInverted.Attributes(0).Name <> "value" Then Return False
            If mvarShowInverted.Attributes(0).Value Is Nothing Then Return False
            If mvarShowInverted.Attributes(0).Value.Trim = "" Then Return False
            Try
                ' XmlConvert.ToBoolean accepts only "true", "false", "1" and "0", with surrounding
                ' whitespace allowed. For example, "1" reads True, but "True" throws, and the
                ' Catch turns that into False.
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowInverted.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' The setter creates the element on first use and appends it to the item root. After
            ' that it only overwrites the attribute, so repeated sets never add duplicate
            ' elements.
            If mvarShowInverted Is Nothing Then mvarShowInverted = QueryDocument.CreateElement("GraphShowInverted") : mvarItemRoot.AppendChild(mvarShowInverted)
            ' XmlConvert.ToString writes lowercase "true" or "false", which the getter reads back
            ' unchanged.
            mvarShowInverted.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            ' Every assignment writes the whole document to disk, so setting several flags in a
            ' row saves the file once per flag.
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public Property ShowLabels() As Boolean Implements IQueryGraphStyle.ShowLabels
        Get
            If mvarShowLabels Is Nothing Then Return False
            If mvarShowLabels.Attributes.Count <= 0 Then Return False
            If mvarShowLabels.Attributes(0).Name <> "value" Then Return False
            If mvarShowLabels.Attributes(0).Value Is Nothing Then Return False
            If mvarShowLabels.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowLabels.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If mvarShowLabels Is Nothing Then mvarShowLabels = QueryDocument.CreateElement("GraphShowLabels") : mvarItemRoot.AppendChild(mvarShowLabels)
            mvarShowLabels.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public Property ShowLabelsX() As Boolean Implements IQueryGraphStyle.ShowLabelsX
        Get
            If mvarShowLabelsX Is Nothing Then Return False
            If mvarShowLabelsX.Attributes.Count <= 0 Then Return False
            If mvarShowLabelsX.Attributes(0).Name <> "value" Then Return False
            If mvarShowLabelsX.Attributes(0).Value Is Nothing Then Return False
            If mvarShowLabelsX.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowLabelsX.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' GraphShowLabelsX and GraphShowLabelsY are separate elements from GraphShowLabels, so
            ' setting one of the three leaves the other two unchanged.
            If mvarShowLabelsX Is Nothing Then mvarShowLabelsX = QueryDocument.CreateElement("GraphShowLabelsX") : mvarItemRoot.AppendChild(mvarShowLabelsX)
            mvarShowLabelsX.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public Property ShowLabelsY() As Boolean Implements IQueryGraphStyle.ShowLabelsY
        Get
            If mvarShowLabelsY Is Nothing Then Return False
            If mvarShowLabelsY.Attributes.Count <= 0 Then Return False
            If mvarShowLabelsY.Attributes(0).Name <> "value" Then Return False
            If mvarShowLabelsY.Attributes(0).Value Is Nothing Then Return False
            If mvarShowLabelsY.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowLabelsY.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If mvarShowLabelsY Is Nothing Then mvarShowLabelsY = QueryDocument.CreateElement("GraphShowLabelsY") : mvarItemRoot.AppendChild(mvarShowLabelsY)
            mvarShowLabelsY.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public Property ShowLegend() As Boolean Implements IQueryGraphStyle.ShowLegend
        Get
            If mvarShowLegend Is Nothing Then Return False
            If mvarShowLegend.Attributes.Count <= 0 Then Return False
            If mvarShowLegend.Attributes(0).Name <> "value" Then Return False
            If mvarShowLegend.Attributes(0).Value Is Nothing Then Return False
            If mvarShowLegend.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowLegend.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If mvarShowLegend Is Nothing Then mvarShowLegend = QueryDocument.CreateElement("GraphShowLegend") : mvarItemRoot.AppendChild(mvarShowLegend)
            mvarShowLegend.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    Public Property ShowOutline() As Boolean Implements IQueryGraphStyle.ShowOutline
        Get
            If mvarShowOutline Is Nothing Then Return False
            If mvarShowOutline.Attributes.Count <= 0 Then Return False
            If mvarShowOutline.Attributes(0).Name <> "value" Then Return False
            If mvarShowOutline.Attributes(0).Value Is Nothing Then Return False
            If mvarShowOutline.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowOutline.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If mvarShowOutline Is Nothing Then mvarShowOutline = QueryDocument.CreateElement("GraphShowOutline") : mvarItemRoot.AppendChild(mvarShowOutline)
            mvarShowOutline.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' The stacked flag follows the same read rules and the same create-on-first-set rule as the
    ''' other flags.
    ''' </summary>
    Public Property ShowStacked() As Boolean Implements IQueryGraphStyle.ShowStacked
        Get
            If mvarShowStacked Is Nothing Then Return False
            If mvarShowStacked.Attributes.Count <= 0 Then Return False
            If mvarShowStacked.Attributes(0).Name <> "value" Then Return False
            If mvarShowStacked.Attributes(0).Value Is Nothing Then Return False
            If mvarShowStacked.Attributes(0).Value.Trim = "" Then Return False
            Try
                Dim MyValue As Boolean = System.Xml.XmlConvert.ToBoolean(mvarShowStacked.Attributes(0).Value)
                Return MyValue
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            If mvarShowStacked Is Nothing Then mvarShowStacked = QueryDocument.CreateElement("GraphShowStacked") : mvarItemRoot.AppendChild(mvarShowStacked)
            mvarShowStacked.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Returns the trimmed text of the CDATA first child. A missing element, an empty element, or a
    ''' first child of any other node type gives an empty string.
    ''' </summary>
    Public Property LastMeasure() As String Implements IQueryGraphStyle.LastMeasure
        Get
            Dim MyValue As String = ""
            If mvarLastMeasure Is Nothing Then Return MyValue
            If mvarLastMeasure.ChildNodes Is Nothing Then Return MyValue
            If mvarLastMeasure.ChildNodes.Count <= 0 Then Return MyValue
            ' GetType is compared exactly, so only a real CDATA section is read. A plain text node
            ' left by hand editing reads as empty.
            If (mvarLastMeasure.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = mvarLastMeasure.ChildNodes(0)
                MyValue = mcs.Value
            End If
            Return MyValue.Trim
        End Get
        Set(ByVal Value As String)
            ' The setter has three cases: it creates the element together with its CDATA, adds
            ' CDATA to an empty element, or overwrites an existing CDATA first child. If the first
            ' child is some other node type, nothing is written and nothing is saved.
            If mvarLastMeasure Is Nothing Then
                mvarLastMeasure = DirectCast(mvarQueryDocument.CreateElement("GraphLastMeasure"), XmlElement)
                mvarItemRoot.AppendChild(mvarLastMeasure)
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarLastMeasure.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf mvarLastMeasure.ChildNodes Is Nothing = True Or mvarLastMeasure.ChildNodes.Count <= 0 Then
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarLastMeasure.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf (mvarLastMeasure.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = DirectCast(mvarLastMeasure.ChildNodes(0), XmlCDataSection)
                ' The value is stored untrimmed, so leading or trailing spaces stay in the file
                ' even though the getter hides them.
                mcs.Value = Value
                QueryDocument.Save(mvarItemFile)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Using the XML this method will return the actual color schema name used to configure the graphs.
    ''' </summary>
    ''' <value>String.</value>
    ''' <returns> Returns color schema name string </returns>
    Public Property SchemaName() As String Implements IQueryGraphStyle.SchemaName
        Get
            ' The default is resolved in layers. The literal name applies first, then the client's
            ' default schema name, and a stored CDATA value wins over both. For example, with a
            ' client default of "Blue" and no GraphSchemaName element, the result is "Blue".
            Dim MyValue As String = "Red Sky"
            ' If Client is Nothing, this check stops the default lookup from throwing, and the
            ' literal name is kept.
            If Not Client Is Nothing Then
                If Not Client.DefaultQueryGraphColorSchema Is Nothing Then
                    MyValue = Client.DefaultQueryGraphColorSchema.ItemName
                End If
            End If
            If mvarSchemaName Is Nothing Then Return MyValue
            If mvarSchemaName.ChildNodes Is Nothing Then Return MyValue
            If mvarSchemaName.ChildNodes.Count <= 0 Then Return MyValue
            If (mvarSchemaName.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = mvarSchemaName.ChildNodes(0)
                MyValue = mcs.Value
            End If
            ' As with LastMeasure, the stored name is trimmed on read but written untrimmed.
            Return MyValue.Trim
        End Get
        Set(ByVal Value As String)
            ' The same three cases as the LastMeasure setter apply: create, fill an empty element,
            ' or overwrite an existing CDATA child.
            If mvarSchemaName Is Nothing Then
                mvarSchemaName = DirectCast(mvarQueryDocument.CreateElement("GraphSchemaName"), XmlElement)
                mvarItemRoot.AppendChild(mvarSchemaName)
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarSchemaName.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf mvarSchemaName.ChildNodes Is Nothing = True Or mvarSchemaName.ChildNodes.Count <= 0 Then
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarSchemaName.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf (mvarSchemaName.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = DirectCast(mvarSchemaName.ChildNodes(0), XmlCDataSection)
                mcs.Value = Value
                QueryDocument.Save(mvarItemFile)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Resolves a schema object by name. An empty argument falls back to the SchemaName property,
    ''' so the stored name or its defaults are used.
    ''' </summary>
    Public Function GetColorSchema(Optional ByVal MySchemaName As String = "") As QueryGraphColorSchema Implements IQueryGraphStyle.GetColorSchema
        Try
            Dim MyReturn As QueryGraphColorSchema = Nothing
            If MySchemaName = "" Then MySchemaName = SchemaName
            ' With no client schemas loaded, MyReturn stays Nothing. An exception here, such as
            ' one raised while reading Client, ends in the Catch and also returns Nothing.
            If Not Client.QueryGraphColorSchemas Is Nothing AndAlso Client.QueryGraphColorSchemas.Count > 0 Then
                ' The first schema in the list is the fallback, so an unknown name still gives a
                ' usable schema whenever the list is not empty.
                MyReturn = Client.QueryGraphColorSchemas(0)
                If Not Client.QueryGraphColorSchemas(MySchemaName) Is Nothing Then
                    MyReturn = Client.QueryGraphColorSchemas(MySchemaName)
                End If
            End If
            Return MyReturn
        Catch ex As Exception
            ' The exception is held in a local and not reported, so any failure here just becomes
            ' a Nothing result.
            Dim e As Exception = ex
        End Try
        Return Nothing
    End Function

#Region " Properties - Item_x - Get "

    ''' <summary>
    ''' Unlike the flags above, this getter compares the uppercased text. "true" and "TRUE" read
    ''' True, while "1" reads False, even though XmlConvert would accept it.
    ''' </summary>
    Public Property Show2DGraph() As Boolean
        Get
            If mvarItemShow2DGraph Is Nothing Then Return False
            If mvarItemShow2DGraph.Attributes.Count <= 0 Then Return False
            If mvarItemShow2DGraph.Attributes(0).Name <> "value" Then Return False
            If mvarItemShow2DGraph.Attributes(0).Value Is Nothing Then Return False
            If mvarItemShow2DGraph.Attributes(0).Value.Trim = "" Then Return False
            Dim MyValue As String = mvarItemShow2DGraph.Attributes(0).Value.ToUpper
            If MyValue = "TRUE" Then
                Return True
            Else
                If MyValue = "FALSE" Then
                    Return False
                Else
                    Return False
                End If
            End If
        End Get
        Set(ByVal Value As Boolean)
            ' This setter never creates its element. If the element is missing, the assignment is
            ' dropped and nothing is saved.
            If mvarItemShow2DGraph Is Nothing Then Exit Property
            mvarItemShow2DGraph.SetAttribute("value", System.Xml.XmlConvert.ToString(Value))
            QueryDocument.Save(mvarItemFile)
        End Set
    End Property

    ''' <summary>
    ''' Holds free-text comments in a "Comments" element as a CDATA section. The getter and setter
    ''' follow the same read rules and the same three write cases as LastMeasure.
    ''' </summary>
    Public Overrides Property ItemComments() As String

        Get
            Dim MyValue As String = ""
            If mvarItemComments Is Nothing Then Return MyValue
            If mvarItemComments.ChildNodes Is Nothing Then Return MyValue
            If mvarItemComments.ChildNodes.Count <= 0 Then Return MyValue
            If (mvarItemComments.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = mvarItemComments.ChildNodes(0)
                MyValue = mcs.Value
            End If
            Return MyValue.Trim
        End Get

        Set(ByVal Value As String)
            If mvarItemComments Is Nothing Then
                ' The element is created with the name "Comments", not with a Graph prefix like
                ' the graph settings.
                mvarItemComments = DirectCast(mvarQueryDocument.CreateElement("Comments"), XmlElement)
                mvarItemRoot.AppendChild(mvarItemComments)
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarItemComments.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf mvarItemComments.ChildNodes Is Nothing = True Or mvarItemComments.ChildNodes.Count <= 0 Then
                Dim mcs As XmlCDataSection = DirectCast(mvarQueryDocument.CreateCDataSection(Value), XmlCDataSection)
                mvarItemComments.AppendChild(mcs)
                QueryDocument.Save(mvarItemFile)
            ElseIf (mvarItemComments.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                Dim mcs As XmlCDataSection = DirectCast(mvarItemComments.ChildNodes(0), XmlCDataSection)
                mcs.Value = Value
                QueryDocument.Save(mvarItemFile)
            End If
        End Set
    End Property

#End Region

#End Region

#Region " Methods "
    ''' <summary>
    ''' Returns the raw inner XML of the 2D graph settings element, or an empty string when that
    ''' element is missing.
    ''' </summary>
    Public Overridable Function GetGraph2DStyleInnerXML() As String
        Dim MyReturn As String = ""

        ' Me.CPGraph2DSetting is read before the element field is tested, so reading that property
        ' runs first whenever mvarItemCPGraph2DSetting is Nothing.
        If mvarItemCPGraph2DSetting Is Nothing AndAlso Me.CPGraph2DSetting Is Nothing Then Return MyReturn

        If mvarItemCPGraph2DSetting Is Nothing Then Return MyReturn

        Return mvarItemCPGraph2DSetting.InnerXml

    End Function

    ''' <summary>
    ''' Replaces the 2D graph settings content with the given fragment. Nothing is changed if the
    ''' text is Nothing or the element is missing.
    ''' </summary>
    Public Overridable Sub SetGraph2DStyleInnerXML(ByVal MyInnerXML As String)
        If MyInnerXML Is Nothing Then
            Exit Sub
        End If
        If mvarItemCPGraph2DSetting Is Nothing Then Exit Sub
        ' RemoveAll on an XmlElement drops its attributes as well as its children, so any
        ' attributes on the settings element are lost.
        If mvarItemCPGraph2DSetting.ChildNodes Is Nothing = False AndAlso mvarItemCPGraph2DSetting.ChildNodes.Count > 0 Then mvarItemCPGraph2DSetting.RemoveAll()
        ' Assigning InnerXml parses the text as an XML fragment. Malformed text throws after the
        ' old content is already removed and before the save, and the exception reaches the
        ' caller.
        mvarItemCPGraph2DSetting.InnerXml = MyInnerXML
        ' Clearing the field means no object built from the old content stays in
        ' mvarCPGraph2DSetting after the replacement.
        mvarCPGraph2DSetting = Nothing
        QueryDocument.Save(mvarItemFile)
    End Sub

    ''' <summary>
    ''' Creates an empty collection on first access. It does not read the document; only
    ''' IsMeasureStyleDefined fills it from the XML.
    ''' </summary>
    Public ReadOnly Property QueryMeasureStyles() As QueryMeasureStyles Implements IQueryTableStyle.QueryMeasureStyles
        Get
            If mvarQueryMeasureStyles Is Nothing Then
                mvarQueryMeasureStyles = New QueryMeasureStyles
            End If
            Return mvarQueryMeasureStyles
        End Get
    End Property

    ''' <summary>
    ''' Each read re-parses the QueryMeasuresStyles section and replaces the cached collection with
    ''' a new one, so callers holding the old collection do not see later reads.
    ''' </summary>
    Public ReadOnly Property IsMeasureStyleDefined() As Boolean Implements IQueryTableStyle.IsMeasureStyleDefined
        Get
            If mvarItemQueryMeasuresStyle Is Nothing Then Return False

            'Validate xml node type
            If mvarItemQueryMeasuresStyle.Name.Equals("QueryMeasuresStyles") = False Then Return False

            If mvarItemQueryMeasuresStyle.ChildNodes Is Nothing Then Return False

            ' When the section has no children, the method returns before the cache is touched, so
            ' any previously cached styles stay in memory.
            If mvarItemQueryMeasuresStyle.ChildNodes.Count = 0 Then Return False
            If mvarItemQueryMeasuresStyle.ChildNodes.Count > 0 Then
                ' we have style nodes
                mvarQueryMeasureStyles = New QueryMeasureStyles
                ' Each child is cast to XmlElement, and only children named QueryAxisMember with
                ' at least one child of their own produce a style.
                For Each node As XmlElement In mvarItemQueryMeasuresStyle.ChildNodes
                    'ignore node if it's not a QueryAxisMember node
                    If node.Name.Equals("QueryAxisMember") Then
                        'Member Node, default values: 
                        If node.ChildNodes.Count > 0 Then
                            ' A fresh style starts with its default field values. Fields whose
                            ' child element is missing, or whose first node is not CDATA, keep
                            ' those defaults.
                            Dim MyMeasureStyle As New QueryMeasureStyle
                            'For each Member unique name, display type prams
                            For Each n As XmlElement In node.ChildNodes
                                ' Child names are matched exactly, and unknown names are skipped.
                                ' If a name occurs twice, the later one overwrites the earlier.
                                Select Case n.Name
                                    Case "MemberUniqueName"
                                        If n.ChildNodes Is Nothing Then
                                            MyMeasureStyle.UniqueName = ""
                                        ElseIf n.ChildNodes.Count <= 0 Then
                                            MyMeasureStyle.UniqueName = ""
                                        ElseIf (n.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                                            Dim mcs As XmlCDataSection = DirectCast(n.ChildNodes(0), XmlCDataSection)
                                            MyMeasureStyle.UniqueName = (mcs.Value)
                                        End If
                                    Case "MemberCaption"
                                        If n.ChildNodes Is Nothing Then
                                            MyMeasureStyle.Caption = ""
                                        ElseIf n.ChildNodes.Count <= 0 Then
                                            MyMeasureStyle.Caption = ""
                                        ElseIf (n.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                                            Dim mcs As XmlCDataSection = DirectCast(n.ChildNodes(0), XmlCDataSection)
                                            MyMeasureStyle.Caption = mcs.Value
                                        End If
                                    Case "DataStyle"
                                        If n.ChildNodes Is Nothing Then
                                            MyMeasureStyle.Style = ""
                                        ElseIf n.ChildNodes.Count <= 0 Then
                                            MyMeasureStyle.Style = ""
                                        ElseIf (n.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                                            Dim mcs As XmlCDataSection = DirectCast(n.ChildNodes(0), XmlCDataSection)
                                            MyMeasureStyle.Style = mcs.Value
                                        End If
                                    Case "DisplayType"
                                        If n.ChildNodes Is Nothing Then
                                            MyMeasureStyle.Display = Nothing
                                        ElseIf n.ChildNodes.Count <= 0 Then
                                            MyMeasureStyle.Display = Nothing
                                        ElseIf (n.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection)) Then
                                            Dim mcs As XmlCDataSection = DirectCast(n.ChildNodes(0), XmlCDataSection)
                                            ' Only non-empty CDATA text is passed to
                                            ' ObjectFromBase64. An empty DisplayType leaves
                                            ' Display at its default value.
                                            If Not String.IsNullOrEmpty(mcs.Value) Then MyMeasureStyle.Display = GarroTix.Orion.Poly.ObjectFromBase64(Of GarroTix.MiniGraph.IMiniGraphConfiguration)(mcs.Value)
                                        End If
                                End Select
                            Next

                            'Add only valid styles
                            If MyMeasureStyle.IsValid Then mvarQueryMeasureStyles.Add(MyMeasureStyle)
                        End If
                    End If
                Next
            End If

            ' The result is True only if at least one parsed style passed the IsValid check. A
            ' section that contains only invalid styles reads as not defined.
            Return mvarQueryMeasureStyles.Count > 0
        End Get
    End Property

#End Region

End Class
