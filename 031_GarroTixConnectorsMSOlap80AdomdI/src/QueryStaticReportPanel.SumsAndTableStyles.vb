' Stores ten table style strings for a report panel, such as rank, sums, data, header and extra
' header styles, each as CDATA text inside its own child element of mvarItemRoot in
' QueryStaticReport.QueryDocument. All ten properties follow the same get and set pattern. Each
' getter reads the first child node of its cached element and returns it trimmed, or an empty
' string. Each setter creates the element and its CDATA node the first time it is used, or
' overwrites the existing CDATA, and calls QueryStaticReport.SaveDocument after every change it
' makes. The setters rely on mvarItemRoot and QueryStaticReport.QueryDocument being set before any
' property is assigned.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Partial Public Class QueryStaticReportPanel
    Inherits BaseObject
    Implements IQueryTableStyle, IQueryDisplayMode, IQueryStaticReportPanelStyle,
        IQueryGraphStyle

    ''' <summary>
    ''' Gets or sets the style text kept in the CDATA child of mvarItemQueryRankRightBottomStyle;
    ''' the element is named "QueryRankRightBottomStyle" when this setter has to create it.
    ''' </summary>
    Public Property QueryRankRightBottomStyle() As String Implements IQueryTableStyle.QueryRankRightBottomStyle
        Get
            ' The result starts as an empty string, so every early Exit Property below returns an
            ' empty string rather than Nothing.
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryRankRightBottomStyle = cn_DefaultProperty
            ' These three checks cover an element that was never created, one with no children,
            ' and one whose child list is empty; each returns the empty default.
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryRankRightBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryRankRightBottomStyle = objCData.Value
            End If
            ' Only the returned copy is trimmed, and the stored CDATA keeps its spacing. For
            ' example, stored "  color:red;  " is returned as "color:red;".
            QueryRankRightBottomStyle = QueryRankRightBottomStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            ' First use: the element does not exist yet, so it is built, attached under
            ' mvarItemRoot, given one CDATA child holding Value, and saved.
            If mvarItemQueryRankRightBottomStyle Is Nothing Then
                ' The element is created through QueryStaticReport.QueryDocument, so it belongs to
                ' the same XmlDocument that owns mvarItemRoot; AppendChild needs that.
                mvarItemQueryRankRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QueryRankRightBottomStyle")
                ' Keeping the new element in the field means later gets and sets reach this node
                ' directly and no second element is appended.
                mvarItemRoot.AppendChild(mvarItemQueryRankRightBottomStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryRankRightBottomStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightBottomStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryRankRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryRankRightBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                ' Assigning Value replaces the whole CDATA text; the element and its position
                ' under mvarItemRoot stay the same.
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryRankRightStyle, stored under an element named
    ''' "QueryRankRightStyle" when created here.
    ''' </summary>
    Public Property QueryRankRightStyle() As String Implements IQueryTableStyle.QueryRankRightStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryRankRightStyle = cn_DefaultProperty
            ' A panel whose document has no such element reads as an empty style, not an error.
            If mvarItemQueryRankRightStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryRankRightStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryRankRightStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryRankRightStyle = objCData.Value
            End If
            ' Trim removes leading and trailing whitespace, so a CDATA holding only spaces reads
            ' back as an empty string.
            QueryRankRightStyle = QueryRankRightStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            ' Creation and the first value are written together here, so after this branch the
            ' getter's CDATA match succeeds at once.
            If mvarItemQueryRankRightStyle Is Nothing Then
                mvarItemQueryRankRightStyle = QueryStaticReport.QueryDocument.CreateElement("QueryRankRightStyle")
                mvarItemRoot.AppendChild(mvarItemQueryRankRightStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryRankRightStyle.ChildNodes Is Nothing Or mvarItemQueryRankRightStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryRankRightStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryRankRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                ' The cast is made only after the type name check has passed.
                objCData = CType(mvarItemQueryRankRightStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                ' Every successful assignment saves immediately, so setting several style
                ' properties in a row calls SaveDocument once for each.
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQuerySumsBottomStyle, under an element named
    ''' "QuerySumsBottomStyle".
    ''' </summary>
    Public Property QuerySumsBottomStyle() As String Implements IQueryTableStyle.QuerySumsBottomStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QuerySumsBottomStyle = cn_DefaultProperty
            ' Reads never create the element; only the setter adds it to the document.
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQuerySumsBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QuerySumsBottomStyle = objCData.Value
            End If
            QuerySumsBottomStyle = QuerySumsBottomStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            ' Setting "x" on a fresh panel appends
            ' <QuerySumsBottomStyle><![CDATA[x]]></QuerySumsBottomStyle> under mvarItemRoot and
            ' saves.
            If mvarItemQuerySumsBottomStyle Is Nothing Then
                mvarItemQuerySumsBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsBottomStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsBottomStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQuerySumsBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQuerySumsRightBottomStyle, under an element named
    ''' "QuerySumsRightBottomStyle".
    ''' </summary>
    Public Property QuerySumsRightBottomStyle() As String Implements IQueryTableStyle.QuerySumsRightBottomStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QuerySumsRightBottomStyle = cn_DefaultProperty
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQuerySumsRightBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QuerySumsRightBottomStyle = objCData.Value
            End If
            QuerySumsRightBottomStyle = QuerySumsRightBottomStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            ' Assigning the field before the appends means a failure in a later step still leaves
            ' the field pointing at the new element.
            If mvarItemQuerySumsRightBottomStyle Is Nothing Then
                mvarItemQuerySumsRightBottomStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsRightBottomStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightBottomStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsRightBottomStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightBottomStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightBottomStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsRightBottomStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                ' Reassigning the same text still rewrites the node and calls SaveDocument; no
                ' comparison with the old value is made.
                objCData = CType(mvarItemQuerySumsRightBottomStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQuerySumsRightStyle, under an element named "QuerySumsRightStyle".
    ''' </summary>
    Public Property QuerySumsRightStyle() As String Implements IQueryTableStyle.QuerySumsRightStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QuerySumsRightStyle = cn_DefaultProperty
            ' Each property uses its own cached element field, so the ten styles never share or
            ' overwrite each other's nodes.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQuerySumsRightStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QuerySumsRightStyle = objCData.Value
            End If
            QuerySumsRightStyle = QuerySumsRightStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            ' Elements are appended in the order the setters are first called, so the child order
            ' under mvarItemRoot follows the order of use.
            If mvarItemQuerySumsRightStyle Is Nothing Then
                mvarItemQuerySumsRightStyle = QueryStaticReport.QueryDocument.CreateElement("QuerySumsRightStyle")
                mvarItemRoot.AppendChild(mvarItemQuerySumsRightStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsRightStyle.ChildNodes Is Nothing Or mvarItemQuerySumsRightStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQuerySumsRightStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQuerySumsRightStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQuerySumsRightStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryTableDataStyle, but the element this setter creates is named
    ''' "DataStyle", not after the property.
    ''' </summary>
    Public Property QueryTableDataStyle() As String Implements IQueryTableStyle.QueryTableDataStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryTableDataStyle = cn_DefaultProperty
            ' An empty result means that no data style has been stored for the panel.
            If mvarItemQueryTableDataStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableDataStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryTableDataStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableDataStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryTableDataStyle = objCData.Value
            End If
            QueryTableDataStyle = QueryTableDataStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            If mvarItemQueryTableDataStyle Is Nothing Then
                ' The element name "DataStyle" differs from the property name. Any code that looks
                ' this node up by name must use "DataStyle".
                mvarItemQueryTableDataStyle = QueryStaticReport.QueryDocument.CreateElement("DataStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableDataStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableDataStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableDataStyle.ChildNodes Is Nothing Or mvarItemQueryTableDataStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableDataStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableDataStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                ' Overwriting in place keeps any nodes after the CDATA untouched; only the text of
                ' the first child changes.
                objCData = CType(mvarItemQueryTableDataStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryTableRowHeaderStyle, with the element named
    ''' "TableRowHeaderStyle" when created.
    ''' </summary>
    Public Property QueryTableRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableRowHeaderStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryTableRowHeaderStyle = cn_DefaultProperty
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableRowHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryTableRowHeaderStyle = objCData.Value
            End If
            QueryTableRowHeaderStyle = QueryTableRowHeaderStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            If mvarItemQueryTableRowHeaderStyle Is Nothing Then
                ' "TableRowHeaderStyle" drops the "Query" prefix used by the rank and sums
                ' elements, so lookups by name must use it exactly as written.
                mvarItemQueryTableRowHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableRowHeaderStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableRowHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableRowHeaderStyle.ChildNodes.Count <= 0 Then
                ' Here as elsewhere, an element left empty by loading gets its first CDATA child
                ' in this branch, and the save follows.
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableRowHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableRowHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryTableColumnHeaderStyle, with the element named
    ''' "TableColumnHeaderStyle" when created.
    ''' </summary>
    Public Property QueryTableColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableColumnHeaderStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryTableColumnHeaderStyle = cn_DefaultProperty
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableColumnHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryTableColumnHeaderStyle = objCData.Value
            End If
            ' The getter has no side effects on the document and never calls SaveDocument.
            QueryTableColumnHeaderStyle = QueryTableColumnHeaderStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            If mvarItemQueryTableColumnHeaderStyle Is Nothing Then
                ' "TableColumnHeaderStyle" is the element name this setter writes, so it must
                ' match whatever reads the saved document by name.
                mvarItemQueryTableColumnHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableColumnHeaderStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableColumnHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableColumnHeaderStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableColumnHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                ' If the element was loaded with text instead of CDATA, this test fails and the
                ' assignment is dropped without a save.
                objCData = CType(mvarItemQueryTableColumnHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryTableExtraRowHeaderStyle, with the element named
    ''' "TableExtraRowHeaderStyle" when created.
    ''' </summary>
    Public Property QueryTableExtraRowHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraRowHeaderStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryTableExtraRowHeaderStyle = cn_DefaultProperty
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryTableExtraRowHeaderStyle = objCData.Value
            End If
            QueryTableExtraRowHeaderStyle = QueryTableExtraRowHeaderStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            If mvarItemQueryTableExtraRowHeaderStyle Is Nothing Then
                ' The element is named "TableExtraRowHeaderStyle" and is attached directly under
                ' mvarItemRoot, like every other style element here.
                mvarItemQueryTableExtraRowHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableExtraRowHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraRowHeaderStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableExtraRowHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraRowHeaderStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraRowHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                ' The existing CDATA is reused, so the number of children does not grow on
                ' repeated sets.
                objCData = CType(mvarItemQueryTableExtraRowHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Same pattern for mvarItemQueryTableExtraColumnHeaderStyle, with the element named
    ''' "TableExtraColumnHeaderStyle" when created.
    ''' </summary>
    Public Property QueryTableExtraColumnHeaderStyle() As String Implements IQueryTableStyle.QueryTableExtraColumnHeaderStyle
        Get
            Const cn_DefaultProperty As String = ""
            Dim objCData As System.Xml.XmlCDataSection
            QueryTableExtraColumnHeaderStyle = cn_DefaultProperty
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Then
                Exit Property
            ElseIf mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                Exit Property
            ElseIf mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                QueryTableExtraColumnHeaderStyle = objCData.Value
            End If
            ' Trimming on read means values written with surrounding spaces compare equal once
            ' they are read back.
            QueryTableExtraColumnHeaderStyle = QueryTableExtraColumnHeaderStyle.Trim
        End Get
        Set(ByVal Value As String)
            Dim objCData As System.Xml.XmlCDataSection
            If mvarItemQueryTableExtraColumnHeaderStyle Is Nothing Then
                ' "TableExtraColumnHeaderStyle" is the element name written on first assignment,
                ' and later sets reuse this node through the field.
                mvarItemQueryTableExtraColumnHeaderStyle = QueryStaticReport.QueryDocument.CreateElement("TableExtraColumnHeaderStyle")
                mvarItemRoot.AppendChild(mvarItemQueryTableExtraColumnHeaderStyle)
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes Is Nothing Or mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes.Count <= 0 Then
                objCData = QueryStaticReport.QueryDocument.CreateCDataSection(Value)
                mvarItemQueryTableExtraColumnHeaderStyle.AppendChild(objCData)
                QueryStaticReport.SaveDocument()
            ElseIf mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0).GetType.FullName = "System.Xml.XmlCDataSection" Then
                objCData = CType(mvarItemQueryTableExtraColumnHeaderStyle.ChildNodes(0), System.Xml.XmlCDataSection)
                ' Assigning an empty string leaves an empty CDATA node in place; the element is
                ' not removed, and the getter then returns an empty string.
                objCData.Value = Value
                QueryStaticReport.SaveDocument()
            End If
        End Set
    End Property

End Class
