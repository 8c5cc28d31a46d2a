''' <summary>
''' Holds nothing but compile-time constants, spread over eight classes: six classes of dotted
''' module name strings grouped by area, a KPI class with indicator display names, field positions
''' and a path separator, and a class of menu captions. No type here has methods, fields or state,
''' so there is no call order to respect. The contract is the exact text or number of each value.
''' Public Const values are copied into every assembly that references them when that assembly is
''' compiled, so a changed value takes effect only after each dependent project is rebuilt. The
''' Region blocks only fold lines in the editor and do not change the compiled members.
''' </summary>
Public Class InteropAdomdSolutionModules

#Region " Solution constants "

    ''' <summary>
    ''' Every value in this class shares one prefix ending in AdomdInterop.Solutions and differs
    ''' only in its last segment, so that segment is what tells two values apart.
    ''' </summary>
    Public Const MODULE_NAME_CLIENT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Client"

    ''' <summary>
    ''' Plural and singular names come in pairs whose strings differ by a trailing s. For example,
    ''' the value ending in Solutions.Project is a prefix of the one ending in Solutions.Projects,
    ''' so a StartsWith test on the singular also matches the plural.
    ''' </summary>
    Public Const MODULE_NAME_SOLUTION_PROJECTS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Projects"
    Public Const MODULE_NAME_SOLUTION_PROJECT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project"

    ''' <summary>
    ''' This value ends in Solutions.Solutions, with the last segment repeating the namespace
    ''' segment before it. The singular on the next constant ends in Solutions.Solution.
    ''' </summary>
    Public Const MODULE_NAME_SOLUTIONS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solutions"
    Public Const MODULE_NAME_SOLUTION As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution"

#End Region

#Region " Query constants "

    ''' <summary>
    ''' Designers and editors each have a collection name and an item name. Here the collection is
    ''' declared first, but later groups put the item first, so the order of declarations carries no
    ''' meaning.
    ''' </summary>
    Public Const MODULE_QUERY_DESIGNERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigners"
    Public Const MODULE_QUERY_EDITORS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditors"

    Public Const MODULE_QUERY_DESIGNER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner"
    Public Const MODULE_QUERY_EDITOR As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryEditor"

    ''' <summary>
    ''' The axis member pair lists the item before the collection, the reverse of the designer and
    ''' editor pairs above.
    ''' </summary>
    Public Const MODULE_QUERY_AXIS_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryAxisMember"
    Public Const MODULE_QUERY_AXIS_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryAxisMembers"

    ''' <summary>
    ''' Histories and history follow the same trailing-s pattern, so QueryHistory is a prefix of
    ''' QueryHistories.
    ''' </summary>
    Public Const MODULE_QUERY_HISTORIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistories"
    Public Const MODULE_QUERY_HISTORY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory"

#End Region

#Region " Query internal constants "

    ''' <summary>
    ''' These values place Internal right after Query, as in QueryInternalDesigner. That puts
    ''' QueryInternalDesigner and QueryDesigner on different branches after "Query", and neither
    ''' string is a prefix of the other.
    ''' </summary>
    Public Const MODULE_QUERY_INTERNAL_DESIGNERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryInternalDesigners"
    Public Const MODULE_QUERY_INTERNAL_EDITORS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryInternalEditors"

    Public Const MODULE_QUERY_INTERNAL_DESIGNER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryInternalDesigner"
    Public Const MODULE_QUERY_INTERNAL_EDITOR As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryInternalEditor"

    ''' <summary>
    ''' The temp group has editor names only; this class declares no temp designer constant.
    ''' </summary>
    Public Const MODULE_QUERY_TEMP_EDITORS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTempEditors"
    Public Const MODULE_QUERY_TEMP_EDITOR As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryTempEditor"

#End Region

#Region " Query dynamic constants "

    ''' <summary>
    ''' The constant name repeats QUERY, but the value holds the word once and ends in
    ''' QueryParameters.
    ''' </summary>
    Public Const MODULE_QUERY_QUERY_PARAMETERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameters"
    Public Const MODULE_QUERY_QUERY_PARAMETER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryParameter"

#End Region

#Region " Dashboard constants "

    ''' <summary>
    ''' Dashboard values spell the word DashBoard with a capital B. Under the default Option Compare
    ''' Binary, an = test against text spelled Dashboard returns False.
    ''' </summary>
    Public Const MODULE_QUERY_DASHBOARDS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoards"
    Public Const MODULE_QUERY_DASHBOARD As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoard"

    ''' <summary>
    ''' Groups and panels repeat the collection-then-item order of the dashboard pair, and each
    ''' singular is a prefix of its plural.
    ''' </summary>
    Public Const MODULE_QUERY_DASHBOARD_GROUPS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroups"
    Public Const MODULE_QUERY_DASHBOARD_GROUP As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardGroup"

    Public Const MODULE_QUERY_DASHBOARD_PANELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanels"
    Public Const MODULE_QUERY_DASHBOARD_PANEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDashBoardPanel"

#End Region

#Region " Static report constants "

    ''' <summary>
    ''' StaticReport and StaticReports have no Query segment, unlike the static report values that
    ''' follow. A StartsWith test on QueryStaticReport therefore leaves these two out.
    ''' </summary>
    Public Const MODULE_STATIC_REPORT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReport"
    Public Const MODULE_STATIC_REPORTS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.StaticReports"

    ''' <summary>
    ''' QueryStaticReport is a prefix of every other value in this region from here down, including
    ''' the groups, panels, cell, hierarchies, levels and members, so a prefix test on it matches
    ''' all of them.
    ''' </summary>
    Public Const MODULE_QUERY_STATIC_REPORT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReport"
    Public Const MODULE_QUERY_STATIC_REPORTS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReports"

    Public Const MODULE_QUERY_STATIC_REPORT_GROUPS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportGroups"
    Public Const MODULE_QUERY_STATIC_REPORT_GROUP As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportGroup"

    Public Const MODULE_QUERY_STATIC_REPORT_PANELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanels"
    Public Const MODULE_QUERY_STATIC_REPORT_PANEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel"

    ''' <summary>
    ''' Cell has an item constant only, with no plural counterpart.
    ''' </summary>
    Public Const MODULE_QUERY_STATIC_REPORT_CELL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportCell"

    ''' <summary>
    ''' The value here ends in QueryStaticReportHeirarchies, while the singular on the next constant
    ''' ends in Hierarchy. Because of that, the singular is not a prefix of the plural, as it is for
    ''' the other pairs.
    ''' </summary>
    Public Const MODULE_QUERY_STATIC_REPORT_HIERARCHIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies"
    Public Const MODULE_QUERY_STATIC_REPORT_HIERARCHY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy"

    ''' <summary>
    ''' Levels and members return to item-first order. Each singular value is a prefix of its
    ''' plural.
    ''' </summary>
    Public Const MODULE_QUERY_STATIC_REPORT_LEVEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportLevel"
    Public Const MODULE_QUERY_STATIC_REPORT_LEVELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportLevels"

    Public Const MODULE_QUERY_STATIC_REPORT_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMember"
    Public Const MODULE_QUERY_STATIC_REPORT_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportMembers"

#End Region

End Class

''' <summary>
''' Values in this class share a prefix ending in AdomdInterop.QueryContext. The constants down to
''' the table cell member name single objects, and their collections follow.
''' </summary>
Public Class InteropAdomdQueryContextModules

#Region " Query context constants "

    ''' <summary>
    ''' The constant name includes QUERY, but the value ends in AxisObject without a Query segment.
    ''' The plural further down also ends in AxisObjects.
    ''' </summary>
    Public Const MODULE_QUERY_AXIS_OBJECT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.AxisObject"

    ''' <summary>
    ''' Drill down and drill up differ only after QueryDrill, so a prefix test on QueryDrill matches
    ''' both.
    ''' </summary>
    Public Const MODULE_QUERY_DRILL_DOWN As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryDrillDown"
    Public Const MODULE_QUERY_DRILL_UP As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryDrillUp"
    ''' <summary>
    ''' This is the single value in this class that names a 2D graph object. Its segment is
    ''' QueryGraph2DAllMember.
    ''' </summary>
    Public Const MODULE_QUERY_GRAPH_2D_ALL_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryGraph2DAllMember"
    Public Const MODULE_QUERY_MEASURE As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure"
    Public Const MODULE_QUERY_RESULT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult"
    ''' <summary>
    ''' QueryTableCell is a prefix of QueryTableCellMember and QueryTableCellMembers as well, so a
    ''' StartsWith test on the cell value also catches both member values.
    ''' </summary>
    Public Const MODULE_QUERY_TABLE_CELL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell"
    Public Const MODULE_QUERY_TABLE_CELL_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMember"

    ''' <summary>
    ''' The collection names start here. Each adds s to its singular above, except
    ''' QueryObjectCollection, which has no singular in this class.
    ''' </summary>
    Public Const MODULE_QUERY_AXIS_OBJECTS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.AxisObjects"
    Public Const MODULE_QUERY_MEASURES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasures"
    Public Const MODULE_QUERY_OBJECT_COLLECTION As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryObjectCollection"
    Public Const MODULE_QUERY_TABLE_CELL_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCellMembers"

#End Region

#Region " Cellset parser constants "

    ''' <summary>
    ''' QueryCellsetParser is a prefix of all six hierarchy, level and member values below, so a
    ''' StartsWith test on it matches seven constants in this region.
    ''' </summary>
    Public Const MODULE_QUERY_CELLSET_PARSER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParser"

    ''' <summary>
    ''' Hierarchy is not a prefix of Hierarchies because the y becomes ies. Level/Levels and
    ''' Member/Members differ only by a trailing s.
    ''' </summary>
    Public Const MODULE_QUERY_CELLSET_PARSER_HIERARCHIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserHierarchies"
    Public Const MODULE_QUERY_CELLSET_PARSER_HIERARCHY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserHierarchy"

    Public Const MODULE_QUERY_CELLSET_PARSER_LEVEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserLevel"
    Public Const MODULE_QUERY_CELLSET_PARSER_LEVELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserLevels"

    Public Const MODULE_QUERY_CELLSET_PARSER_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserMember"
    Public Const MODULE_QUERY_CELLSET_PARSER_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryCellsetParserMembers"

#End Region

#Region " Table parser constants "

    ''' <summary>
    ''' The table parser values spell Heirarchy and Heirarchies, while the cellset parser values
    ''' spell Hierarchy. Replacing Cellset with Table in a cellset parser value therefore does not
    ''' produce these strings.
    ''' </summary>
    Public Const MODULE_QUERY_TABLE_PARSER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParser"

    Public Const MODULE_QUERY_TABLE_PARSER_HIERARCHIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchies"
    Public Const MODULE_QUERY_TABLE_PARSER_HIERARCHY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserHeirarchy"

    ''' <summary>
    ''' Level and member pairs here match the cellset parser pattern, with Table in place of
    ''' Cellset.
    ''' </summary>
    Public Const MODULE_QUERY_TABLE_PARSER_LEVEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevel"
    Public Const MODULE_QUERY_TABLE_PARSER_LEVELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserLevels"

    Public Const MODULE_QUERY_TABLE_PARSER_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember"
    Public Const MODULE_QUERY_TABLE_PARSER_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMembers"

#End Region

End Class

''' <summary>
''' Values from here switch to a prefix in a Controls namespace ending in InteropAdomd. That segment
''' reverses the word order of the AdomdInterop used by the connector classes above.
''' </summary>
Public Class InteropAdomdQueryDesignerModules

#Region " Query designer constants "

    ''' <summary>
    ''' Each designer value ends in Source and names its specific part before that suffix, as in
    ''' QueryDesignerDataSource.
    ''' </summary>
    Public Const MODULE_QUERY_DESIGNER_DATA_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource"
    Public Const MODULE_QUERY_DESIGNER_DIMENSION_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDimensionSource"
    Public Const MODULE_QUERY_DESIGNER_EDITOR_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerEditorSource"
    Public Const MODULE_QUERY_DESIGNER_GRAPH2D_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerGraph2DSource"
    Public Const MODULE_QUERY_DESIGNER_HISTORY_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerHistorySource"
    Public Const MODULE_QUERY_DESIGNER_MEMBER_PROPERTY_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerMemberPropertySource"
    Public Const MODULE_QUERY_DESIGNER_PARAMETER_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerParameterSource"
    Public Const MODULE_QUERY_DESIGNER_RESULTS_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerResultsSource"
    Public Const MODULE_QUERY_DESIGNER_SETTINGS_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerSettingsSource"
    ''' <summary>
    ''' The plain QueryDesignerSource is not a prefix of the specific values, because their
    ''' distinguishing word sits between Designer and Source.
    ''' </summary>
    Public Const MODULE_QUERY_DESIGNER_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerSource"
    Public Const MODULE_QUERY_DESIGNER_TABLE_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerTableSource"
    ''' <summary>
    ''' LayoutSource and LayoutDataSource split at Layout. Neither is a prefix of the other.
    ''' </summary>
    Public Const MODULE_QUERY_DESIGNER_LAYOUT_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerLayoutSource"
    Public Const MODULE_QUERY_DESIGNER_LAYOUT_DATA_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerLayoutDataSource"
    ''' <summary>
    ''' This value puts Internal before Designer, giving QueryInternalDesignerSource, while the
    ''' constant name puts INTERNAL after DESIGNER.
    ''' </summary>
    Public Const MODULE_QUERY_DESIGNER_INTERNAL_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryInternalDesignerSource"

#End Region

End Class

''' <summary>
''' The editor class mirrors twelve of the fourteen designer entries. It has no data source and no
''' member property source.
''' </summary>
Public Class InteropAdomdQueryEditorModules

#Region " Query editor constants "

    Public Const MODULE_QUERY_EDITOR_DIMENSION_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorDimensionSource"
    Public Const MODULE_QUERY_EDITOR_EDITOR_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorEditorSource"
    Public Const MODULE_QUERY_EDITOR_GRAPH2D_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorGraph2DSource"
    Public Const MODULE_QUERY_EDITOR_HISTORY_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorHistorySource"
    Public Const MODULE_QUERY_EDITOR_PARAMETER_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorParameterSource"
    Public Const MODULE_QUERY_EDITOR_RESULTS_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorResultsSource"
    Public Const MODULE_QUERY_EDITOR_SETTINGS_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorSettingsSource"
    Public Const MODULE_QUERY_EDITOR_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorSource"
    Public Const MODULE_QUERY_EDITOR_TABLE_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorTableSource"
    Public Const MODULE_QUERY_EDITOR_LAYOUT_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorLayoutSource"
    Public Const MODULE_QUERY_EDITOR_LAYOUT_DATA_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryEditorLayoutDataSource"
    ''' <summary>
    ''' As with the designer, Internal comes before Editor in the value, giving
    ''' QueryInternalEditorSource.
    ''' </summary>
    Public Const MODULE_QUERY_EDITOR_INTERNAL_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryInternalEditorSource"

#End Region

End Class

''' <summary>
''' Of the six document values, QueryDocumentDesigner and QueryDocumentTemplates lack the Source
''' suffix that the other four carry.
''' </summary>
Public Class InteropAdomdQueryDocumentModules

#Region " Query document constants "

    Public Const MODULE_QUERY_DOCUMENT_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentSource"
    Public Const MODULE_QUERY_DOCUMENT_DATA_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentDataSource"
    Public Const MODULE_QUERY_DOCUMENT_DESIGNER As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentDesigner"
    Public Const MODULE_QUERY_DOCUMENT_TEMPLATES As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentTemplates"
    Public Const MODULE_QUERY_DOCUMENT_TABLE_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentTableSource"
    Public Const MODULE_QUERY_DOCUMENT_GRAPH2D_SOURCE As String = _
        "GarroTix.Controls.MSOlap80.InteropAdomd.QueryDocumentGraph2DSource"

#End Region

End Class

''' <summary>
''' Values in this class share a prefix ending in AdomdInterop.Parser. Singular names come first and
''' plurals start at the filter conditions.
''' </summary>
Public Class InteropAdomdParserModules

#Region " Parser constants "

    ''' <summary>
    ''' The value ends in Parser.Parser, where the first Parser is the namespace segment and the
    ''' second is the type segment.
    ''' </summary>
    Public Const MODULE_PARSER_PARSER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.Parser"
    Public Const MODULE_PARSER_PARSER_FILTER_CONDITION As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterCondition"
    Public Const MODULE_PARSER_PARSER_FILTER_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMember"
    ''' <summary>
    ''' ParserFunction is a prefix of ParserFunctionParameter, ParserFunctions and
    ''' ParserFunctionParameters, so a StartsWith test on it matches four values.
    ''' </summary>
    Public Const MODULE_PARSER_PARSER_FUNCTION As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction"
    Public Const MODULE_PARSER_PARSER_FUNCTION_PARAMETER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameter"
    ''' <summary>
    ''' Both the constant name and the value spell Heirarchy here, unlike the Hierarchy spelling in
    ''' the cellset parser class.
    ''' </summary>
    Public Const MODULE_PARSER_PARSER_HEIRARCHY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserHeirarchy"
    Public Const MODULE_PARSER_PARSER_LEVEL As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserLevel"
    ''' <summary>
    ''' ParserMember is a prefix of ParserMemberProperty and its plural as well as ParserMembers.
    ''' ParserMember does not start ParserFilterMember, because Filter comes first there.
    ''' </summary>
    Public Const MODULE_PARSER_PARSER_MEMBER As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMember"
    Public Const MODULE_PARSER_PARSER_MEMBER_PROPERTY As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperty"
    Public Const MODULE_PARSER_PARSER_OBJECT As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject"

    ''' <summary>
    ''' Plurals add s to the singular, except ParserHeirarchies and ParserMemberProperties. For
    ''' those two the y becomes ies, so the singular is not a prefix of its plural.
    ''' </summary>
    Public Const MODULE_PARSER_PARSER_FILTER_CONDITIONS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterConditions"
    Public Const MODULE_PARSER_PARSER_FILTER_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFilterMembers"
    Public Const MODULE_PARSER_PARSER_FUNCTIONS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctions"
    Public Const MODULE_PARSER_PARSER_FUNCTION_PARAMETERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunctionParameters"
    Public Const MODULE_PARSER_PARSER_HEIRARCHIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserHeirarchies"
    Public Const MODULE_PARSER_PARSER_LEVELS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserLevels"
    Public Const MODULE_PARSER_PARSER_MEMBERS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMembers"
    Public Const MODULE_PARSER_PARSER_MEMBER_PROPERTIES As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserMemberProperties"
    Public Const MODULE_PARSER_PARSER_OBJECTS As String = _
        "GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects"

#End Region

End Class

''' <summary>
''' Holds display names for KPI status and trend graphics, the integer positions of KPI fields, and
''' a one-character backslash separator. In Visual Basic "\" is not an escape, so joining A and B
''' with it gives A\B.
''' </summary>
Public Class KPI
#Region " Abstract Constant Definitions "
    ''' <summary>
    ''' Status names contain spaces and hyphens, for example "Gauge - Ascending", and an exact
    ''' string comparison must match them character for character.
    ''' </summary>
    Public Const STATUS_SHAPES As String = "Shapes"
    Public Const STATUS_TRAFFIC_LIGHT As String = "Traffic Light"
    Public Const STATUS_ROAD_SIGNS As String = "Road Signs"
    ''' <summary>
    ''' The gauge pair differs only in the word after the hyphen: Ascending here and Descending for
    ''' the reversed constant.
    ''' </summary>
    Public Const STATUS_GAUGE As String = "Gauge - Ascending"
    Public Const STATUS_REVERSED_GAUGE As String = "Gauge - Descending"
    Public Const STATUS_THERMOMETER As String = "Thermometer"
    Public Const STATUS_CYLINDER As String = "Cylinder"
    ''' <summary>
    ''' STATUS_FACES and TREND_FACES hold the same text, "Smiley Face". Once a value is compared as
    ''' a string, it cannot show which of the two groups it came from.
    ''' </summary>
    Public Const STATUS_FACES As String = "Smiley Face"
    Public Const STATUS_VARIANCE_ARROW As String = "Variance Arrow"
    ''' <summary>
    ''' The trend names start here. The two status arrow names belong to this trend group even
    ''' though they contain the word Status.
    ''' </summary>
    Public Const TREND_STANDARD As String = "Standard Arrow"
    Public Const TREND_STATUS_ARROW As String = "Status Arrow - Ascending"
    Public Const TREND_REVERSED_STATUS_ARROW As String = "Status Arrow - Descending"
    Public Const TREND_FACES As String = "Smiley Face"

    ' KPI Fields
    Public Const FIELD_STRUCTURE As Integer = 0
    ''' <summary>
    ''' Field positions run contiguously from FIELD_STRUCTURE at 0 to FIELD_WEIGHT at 5. Dim
    ''' a(FIELD_WEIGHT) therefore creates six elements, since Visual Basic array bounds give the
    ''' upper index.
    ''' </summary>
    Public Const FIELD_VALUE As Integer = 1
    Public Const FIELD_GOAL As Integer = 2
    Public Const FIELD_STATUS As Integer = 3
    Public Const FIELD_TREND As Integer = 4
    ''' <summary>
    ''' FIELD_WEIGHT is the highest position, and an array sized by it has room for every field
    ''' above.
    ''' </summary>
    Public Const FIELD_WEIGHT As Integer = 5

    'Path
    Public Const PATH_DELIMITER As String = "\"
#End Region
End Class

''' <summary>
''' Class <c>MenuConstants</c> contains fixed menu item names.
''' </summary>
Public Class MenuConstants
#Region " Main menu items "
    ''' <summary>
    ''' An ampersand marks the following character as the menu access key, so "&amp;File" shows File
    ''' with F underlined and responds to Alt+F. The ampersand is part of the string, so comparing
    ''' against the visible word alone does not match.
    ''' </summary>
    Public Const MAIN_MENU_TOP_FILE As String = "&File"
    Public Const MAIN_MENU_TOP_EDIT As String = "&Edit"
    Public Const MAIN_MENU_TOP_VIEW As String = "&View"
    ''' <summary>
    ''' The access key here is b, because &amp;Tools below already takes T.
    ''' </summary>
    Public Const MAIN_MENU_TOP_TABLE As String = "Ta&ble"
    Public Const MAIN_MENU_TOP_GRAPH As String = "&Graph"
    Public Const MAIN_MENU_TOP_INTERNET As String = "&Internet"
    Public Const MAIN_MENU_TOP_TOOLS As String = "&Tools"
    Public Const MAIN_MENU_TOP_WINDOWS As String = "&Windows"
    Public Const MAIN_MENU_TOP_HELP As String = "&Help"

    ''' <summary>
    ''' File submenu keys are N, O, C, S, A, u, P and E. These letters do not repeat within the
    ''' submenu.
    ''' </summary>
    Public Const MAIN_MENU_FILE_NEW As String = "&New..."
    Public Const MAIN_MENU_FILE_OPEN As String = "&Open..."
    Public Const MAIN_MENU_FILE_CLOSE As String = "&Close"
    ''' <summary>
    ''' The constant name says SAVE_QUERY, but the caption is "&amp;Save...".
    ''' </summary>
    Public Const MAIN_MENU_FILE_SAVE_QUERY As String = "&Save..."
    Public Const MAIN_MENU_FILE_SAVE_ALL_QUERY As String = "Save &All"
    ''' <summary>
    ''' Page Set&amp;up uses u because P is taken by &amp;Print in the same submenu.
    ''' </summary>
    Public Const MAIN_MENU_FILE_PAGE_SET_UP As String = "Page Set&up..."
    Public Const MAIN_MENU_FILE_PRINT As String = "&Print..."
    ''' <summary>
    ''' This caption has no ampersand, so it gets no access key.
    ''' </summary>
    Public Const MAIN_MENU_FILE_PROPERTIES As String = "Properties..."
    Public Const MAIN_MENU_FILE_EXIT As String = "&Exit..."

#End Region

#Region " Main context menu items "
    ''' <summary>
    ''' The context menu captions contain no ampersands. The caption for MENU_FILTER reads Remove,
    ''' not Filter.
    ''' </summary>
    Public Const MENU_FILTER As String = "Remove"
    Public Const MENU_ISOLATE As String = "Isolate"

#Region " Table submenu items "
    ''' <summary>
    ''' Table captions use the first word capitalized followed by lowercase words, as in "Discard
    ''' empty rows", unlike the title case of the main menu.
    ''' </summary>
    Public Const MENU_TABLE_CHANGE_AXIS As String = "Change Axes"
    Public Const MENU_TABLE_ADD_CUBE_DIMENSIONS As String = "Add Cube Dimensions"
    ''' <summary>
    ''' The constant name says OBJECTS, but the caption reads "Add/Remove Members".
    ''' </summary>
    Public Const MENU_TABLE_ADD_REMOVE_OBJECTS As String = "Add/Remove Members"
    Public Const MENU_TABLE_ALLOW_DISTINCT_MEMBERS As String = "Allow distinct members"
    Public Const MENU_TABLE_DISCARD_EMPTY_ROWS As String = "Discard empty rows"
    Public Const MENU_TABLE_DISCARD_EMPTY_COLUMNS As String = "Discard empty columns"
    ''' <summary>
    ''' These two captions name the two opposite placements of measures.
    ''' </summary>
    Public Const MENU_TABLE_MEASURES_IN_COLUMNS As String = "Measures in columns"
    Public Const MENU_TABLE_MEASURES_IN_ROWS As String = "Measures in rows"

    ''' <summary>
    ''' Display heads the Simple, Partial and Full captions that follow it.
    ''' </summary>
    Public Const MENU_TABLE_DISPLAY As String = "Display"
    Public Const MENU_TABLE_DISPLAY_SIMPLE As String = "Simple"
    Public Const MENU_TABLE_DISPLAY_PARTIAL As String = "Partial"
    Public Const MENU_TABLE_DISPLAY_FULL As String = "Full"

    ''' <summary>
    ''' Show As heads the result display captions. The first of them, named QUERY_RESULTS, reads
    ''' Normal.
    ''' </summary>
    Public Const MENU_TABLE_RESULTS_DISPLAY As String = "Show As"
    Public Const MENU_TABLE_RESULTS_DISPLAY_QUERY_RESULTS As String = "Normal"
    Public Const MENU_TABLE_RESULTS_DISPLAY_SUMS As String = "Sums"
    Public Const MENU_TABLE_RESULTS_DISPLAY_PERCENT_SET As String = "Percent In Set"
    Public Const MENU_TABLE_RESULTS_DISPLAY_PERCENT_SERIES As String = "Percent In Series"
    Public Const MENU_TABLE_RESULTS_DISPLAY_MAX_MIN As String = "Max-Min"
    Public Const MENU_TABLE_RESULTS_DISPLAY_DIFFERENCE As String = "Difference"
    Public Const MENU_TABLE_RESULTS_DISPLAY_AVERAGE As String = "Average"
    Public Const MENU_TABLE_RESULTS_DISPLAY_RANK As String = "Rank"
    Public Const MENU_TABLE_RESULTS_DISPLAY_SUBTOTAL As String = "SubTotal"

    ''' <summary>
    ''' The trailing ellipsis is part of the caption text and must be kept in any exact comparison.
    ''' </summary>
    Public Const MENU_TABLE_DEFINE_EXCEPTIONS As String = "Define Exceptions..."

    Public Const MENU_TABLE_CONNECT_TO_CUBE As String = "Connect to cube"

#End Region

#Region " Graph submenu items "
    ''' <summary>
    ''' The graph captions mostly start with Show, followed by the feature they toggle.
    ''' </summary>
    Public Const MENU_GRAPH_DISPLAY_2D As String = "Display 2D Graph"
    Public Const MENU_GRAPH_2D_SETTINGS As String = "Graph Settings"
    Public Const MENU_GRAPH_2D_LEGENDS As String = "Show Legends"
    Public Const MENU_GRAPH_2D_GRID_LINES_X As String = "Show X-Axis Grid Lines"
    Public Const MENU_GRAPH_2D_GRID_LINES_Y As String = "Show Y-Axis Grid Lines"
    Public Const MENU_GRAPH_2D_AXIS_X As String = "Show X-Axis"
    Public Const MENU_GRAPH_2D_AXIS_Y As String = "Show Y-Axis"
    Public Const MENU_GRAPH_2D_AXIS_X_REVERSED As String = "Show X-Axis Reversed"
    Public Const MENU_GRAPH_2D_AXIS_Y_REVERSED As String = "Show Y-Axis Reversed"
    Public Const MENU_GRAPH_2D_POINT_LABELS As String = "Show Point Labels"
    Public Const MENU_GRAPH_2D_OUTLINE As String = "Show Outline"
    Public Const MENU_GRAPH_2D_STACKED As String = "Show Stacked"
    Public Const MENU_GRAPH_2D_INVERTED As String = "Show Inverted"
    Public Const MENU_GRAPH_2D_3D As String = "Show 3D"
    ''' <summary>
    ''' This caption sits among the graph items, but its constant name has no GRAPH segment.
    ''' </summary>
    Public Const MENU_SELECTED_MEASURE As String = "Selected Measure"
    Public Const MENU_GRAPH_2D_TYPE As String = "Graph Type"

    ''' <summary>
    ''' Graph type captions are single words, except "Stacked Bar". HiLo and HiLoOpenClose are
    ''' written without spaces.
    ''' </summary>
    Public Const MENU_GRAPH_TYPE_BAR As String = "Bar"
    Public Const MENU_GRAPH_TYPE_STACKED_BAR As String = "Stacked Bar"
    Public Const MENU_GRAPH_TYPE_PIE As String = "Pie"
    Public Const MENU_GRAPH_TYPE_AREA As String = "Area"
    Public Const MENU_GRAPH_TYPE_LINE As String = "Line"
    Public Const MENU_GRAPH_TYPE_BUBBLE As String = "Bubble"
    Public Const MENU_GRAPH_TYPE_CANDLE As String = "Candle"
    Public Const MENU_GRAPH_TYPE_HI_LO As String = "HiLo"
    Public Const MENU_GRAPH_TYPE_HI_LO_OPEN_CLOSE As String = "HiLoOpenClose"
    Public Const MENU_GRAPH_TYPE_POLAR As String = "Polar"
    Public Const MENU_GRAPH_TYPE_RADAR As String = "Radar"
#End Region

#End Region

    ''' <summary>
    ''' MENU_SORT is declared outside every region, after the main context menu region closes.
    ''' </summary>
    Public Const MENU_SORT As String = "Sort"

End Class
