''' <summary>
''' Contains the XML element and attribute names
''' </summary>
Public Class XML
  ''' <summary>
  ''' The value is a one-character string holding a double quote, because VB doubles a quote inside
  ''' a literal to escape it. Concatenating TAG_OPENING, "Root", OPERATOR_SINGLE_SPACE, "name",
  ''' OPERATOR_EQUAL_TO, DOUBLE_QUOTES, "x", DOUBLE_QUOTES and TAG_CLOSING in that order gives
  ''' &lt;Root name="x"&gt;.
  ''' </summary>
  Public Const DOUBLE_QUOTES As String = """"
  ''' <summary>
  ''' Same text as XML_TAG_START further down. The two are separate literals, so editing one leaves
  ''' the other unchanged.
  ''' </summary>
  Public Const TAG_OPENING As String = "<"
  Public Const TAG_CLOSING As String = ">"
  ''' <summary>
  ''' Opens an end tag, so TAG_END &amp; "Root" &amp; TAG_CLOSING gives &lt;/Root&gt;. It is not the
  ''' same as XML_TAG_END, which is "/&gt;" and closes a self-closing element.
  ''' </summary>
  Public Const TAG_END As String = "</"
  Public Const OPERATOR_EQUAL_TO As String = "="
  ''' <summary>
  ''' Separates an element name from its first attribute, and each attribute from the next. Without
  ''' it the attribute name runs into the tag name and the markup no longer parses.
  ''' </summary>
  Public Const OPERATOR_SINGLE_SPACE As String = " "
  'Root
  Public Const ELEMENT_ROOT As String = "Root"
  'Users
  Public Const ELEMENT_USERS As String = "Users"
  'User
  Public Const ELEMENT_USER As String = "User"
  ''' <summary>
  ''' XML names are case-sensitive, so these texts must match stored documents letter for letter;
  ''' "GUID" and "Guid" would be two different elements.
  ''' </summary>
  Public Const ELEMENT_URL As String = "Url"
  Public Const ELEMENT_GUID As String = "GUID"
  'Panels
  Public Const PANEL_DIRECTION As String = "PanelDirection"
  ''' <summary>
  ''' PanelLag is a different name from the bare "Lag" held in ATTRIBUT_LAG, so a lookup with one
  ''' never finds a value written under the other.
  ''' </summary>
  Public Const PANEL_LAG As String = "PanelLag"

  'RegisteredServers
  Public Const ELEMENT_REGISTERED_SERVERS As String = "RegisteredServers"
  'RegisteredServer
  Public Const ELEMENT_REGISTERED_SERVER As String = "RegisteredServer"
  ''' <summary>
  ''' Connections have their own plural and singular pair, kept apart from the RegisteredServers
  ''' pair above.
  ''' </summary>
  Public Const ELEMENT_REGISTERED_CONNECTIONS As String = "RegisteredConnections"
  Public Const ELEMENT_REGISTERED_CONNECTION As String = "RegisteredConnection"
  'Databases
  Public Const ELEMENT_DATABASES As String = "Databases"
  'Cubes
  Public Const ELEMENT_CUBES As String = "Cubes"
  Public Const ELEMENT_SCOPE As String = "Scope"
  ''' <summary>
  ''' Several of these come as plural and singular pairs, such as Dimensions and Dimension. The
  ''' singulars MeasureGroup and Measure are declared in the next block rather than here.
  ''' </summary>
  Public Const ELEMENT_MEASURE_GROUPS As String = "MeasureGroups"
  Public Const ELEMENT_MEASURES As String = "Measures"
  Public Const ELEMENT_DIMENSIONS As String = "Dimensions"
  Public Const ELEMENT_HIERARCHIES As String = "Hierarchies"
  Public Const ELEMENT_MEMBERS As String = "Members"
  Public Const ELEMENT_SETS As String = "Sets"
  ''' <summary>
  ''' The texts "Dimension", "Dimensions", "Measure" and "Measures" are also held by the CubeView
  ''' constants further down. A search by text alone therefore can't tell the two kinds apart
  ''' without checking the parent element.
  ''' </summary>
  Public Const ELEMENT_DIMENSION As String = "Dimension"
  Public Const ELEMENT_HIERARCHY As String = "Hierarchy"
  Public Const ELEMENT_MEMBER As String = "Member"
  Public Const ELEMENT_PARENT_MEMBER As String = "ParentMember"
  Public Const ELEMENT_SET As String = "Set"
  ''' <summary>
  ''' Named sets and inner queries each get four names: a Groups name, a Group name, a plural and a
  ''' singular.
  ''' </summary>
  Public Const ELEMENT_NAMED_SET_GROUPS As String = "NamedSetGroups"
  Public Const ELEMENT_NAMED_SET_GROUP As String = "NamedSetGroup"
  Public Const ELEMENT_NAMED_SETS As String = "NamedSets"
  Public Const ELEMENT_NAMED_SET As String = "NamedSet"
  Public Const ELEMENT_INNER_QUERY_GROUPS As String = "InnerQueryGroups"
  Public Const ELEMENT_INNER_QUERY_GROUP As String = "InnerQueryGroup"
  Public Const ELEMENT_INNER_QUERIES As String = "InnerQueries"
  Public Const ELEMENT_INNER_QUERY As String = "InnerQuery"
  'MeasureGroups
  Public Const ELEMENT_MEASURE_GROUP As String = "MeasureGroup"
  Public Const ELEMENT_MEASURE As String = "Measure"
  ''' <summary>
  ''' This text contains a space, which an XML element name cannot hold. Despite its prefix, it can
  ''' only be written as an attribute value or element text, never as a tag name.
  ''' </summary>
  Public Const ELEMENT_DEFAULT_GROUP As String = "Default Group"
  Public Const ELEMENT_COMMENTS As String = "Comments"
  Public Const ELEMENT_ABC_ANALYSIS As String = "ABCAnalysis"
  'Menu
  Public Const MENU_MEASURE_TEMPLATE_1 As String = "Accumulated annual values" 'MeasureTemplae - Accumulate per year
  Public Const MENU_MEASURE_TEMPLATE_2 As String = "Accumulated quarterly values" 'MeasureTemplae - Accumulate per quarter
  Public Const MENU_MEASURE_TEMPLATE_3 As String = "Accumulated monthly values" 'MeasureTemplae - Accumulate per month
  Public Const MENU_MEASURE_TEMPLATE_4 As String = "Accumulated weekly values" 'MeasureTemplae - Accumulate per week
  Public Const MENU_MEASURE_TEMPLATE_5 As String = "Average annual values" 'MeasureTemplae - Average per year
  Public Const MENU_MEASURE_TEMPLATE_6 As String = "Average quarterly values" 'MeasureTemplae - Average per quarter
  Public Const MENU_MEASURE_TEMPLATE_7 As String = "Average monthly values" 'MeasureTemplae - Average per month
  Public Const MENU_MEASURE_TEMPLATE_8 As String = "Average weekly values" 'MeasureTemplae - Average per week

  'RegisteredServer
  Public Const ELEMENT_REGISTERED_SERVER_DISPLAY_NAME As String = "DisplayName"
  ''' <summary>
  ''' These are child names of one RegisteredServer entry. Together they describe a single
  ''' registration, from its display name down to database, cube and account names.
  ''' </summary>
  Public Const ELEMENT_REGISTERED_SERVER_DOMAIN_NAME As String = "DomainName"
  Public Const ELEMENT_REGISTERED_SERVER_SERVER_NAME As String = "ServerName"
  Public Const ELEMENT_REGISTERED_SERVER_INSTANCE_NAME As String = "InstanceName"
  Public Const ELEMENT_REGISTERED_SERVER_DATABASE_NAME As String = "DatabaseName"
  Public Const ELEMENT_REGISTERED_SERVER_CUBE_NAME As String = "CubeName"
  Public Const ELEMENT_REGISTERED_SERVER_USER_NAME As String = "UserName"
  Public Const ELEMENT_REGISTERED_SERVER_PASSWORD As String = "Password"
  Public Const ELEMENT_REGISTERED_SERVER_REGISTRATION_DATE As String = "RegistrationDate"

  ''' <summary>
  ''' The text is the plain "Projects", with no solution prefix, so it matches any Projects element
  ''' and not only one under a Solution.
  ''' </summary>
  Public Const ELEMENT_SOLUTION_PROJECTS As String = "Projects"
  Public Const ELEMENT_SOLUTION_PROJECT As String = "Project"
  Public Const ELEMENT_SOLUTIONS As String = "Solutions"
  Public Const ELEMENT_SOLUTION As String = "Solution"

  'Report designers/editors/documents/dashboards/saved queries
  Public Const ELEMENT_STATIC_REPORT As String = "StaticReport"
  Public Const ELEMENT_STATIC_REPORTS As String = "StaticReports"
  Public Const ELEMENT_QUERY_DESIGNER As String = "QueryDesigner"
  Public Const ELEMENT_QUERY_EDITOR As String = "QueryEditor"
  Public Const ELEMENT_QUERY_DOCUMENT As String = "QueryDocument"
  ''' <summary>
  ''' "DashBoard" is written with a capital B here, while ELEMENT_DASHBOARDS further down is
  ''' "Dashboards". Because case matters in XML, these are distinct element names.
  ''' </summary>
  Public Const ELEMENT_QUERY_DASHBOARDS As String = "QueryDashBoards"
  Public Const ELEMENT_QUERY_DASHBOARD As String = "QueryDashBoard"
  Public Const ELEMENT_QUERY_DASHBOARD_GROUPS As String = "QueryDashBoardGroups"
  Public Const ELEMENT_QUERY_DASHBOARD_GROUP As String = "QueryDashBoardGroup"
  Public Const ELEMENT_QUERY_DASHBOARD_PANELS As String = "QueryDashBoardPanels"
  Public Const ELEMENT_QUERY_DASHBOARD_PANEL As String = "QueryDashBoardPanel"
  Public Const ELEMENT_QUERY_DYNAMIC_DOCUMENT As String = "QueryDynamicDocument"
  Public Const ELEMENT_QUERY_DYNAMIC_DOCUMENTS As String = "QueryDynamicDocuments"
  Public Const ELEMENT_QUERY_WORK_SPACES As String = "QueryWorkspaces"

  Public Const ELEMENT_QUERY_STATIC_REPORTS As String = "QueryStaticReports"
  Public Const ELEMENT_QUERY_STATIC_REPORT As String = "QueryStaticReport"
  Public Const ELEMENT_QUERY_STATIC_REPORT_GROUPS As String = "QueryStaticReportGroups"
  Public Const ELEMENT_QUERY_STATIC_REPORT_GROUP As String = "QueryStaticReportGroup"
  Public Const ELEMENT_QUERY_STATIC_REPORT_PANELS As String = "QueryStaticReportPanels"
  Public Const ELEMENT_QUERY_STATIC_REPORT_PANEL As String = "QueryStaticReportPanel"

  ''' <summary>
  ''' These Query names hold the parts of one saved query. Each plural here has a singular twin
  ''' declared further down: QueryParameter, QueryInternalQuery, QueryHistory, QueryLayout and
  ''' QueryProperty.
  ''' </summary>
  Public Const ELEMENT_QUERY_COMMAND As String = "QueryCommand"
  Public Const ELEMENT_QUERY_PARAMETERS As String = "QueryParameters"
  Public Const ELEMENT_QUERY_INTERNAL_QUERIES As String = "QueryInternalQueries"
  Public Const ELEMENT_QUERY_HISTORIES As String = "QueryHistories"
  Public Const ELEMENT_QUERY_LAYOUTS As String = "QueryLayouts"
  Public Const ELEMENT_QUERY_PROPERTIES As String = "QueryProperties"
  'Styles
  Public Const ELEMENT_QUERY_TABLE_STYLES As String = "QueryTableStyles"
  Public Const ELEMENT_QUERY_TABLE_STYLE As String = "QueryTableStyle"
  Public Const ELEMENT_QUERY_GRAPH_STYLES As String = "QueryGraphStyles"
  Public Const ELEMENT_QUERY_GRAPH_STYLE As String = "QueryGraphStyle"
  ''' <summary>
  ''' The text is "QueryExceptionsStyles", with an s after Exception that the constant name lacks.
  ''' The path in XPATH_ELEMNET_QUERY_EXCEPTION uses the same text, so both must change together or
  ''' that query finds nothing.
  ''' </summary>
  Public Const ELEMENT_QUERY_EXCEPTION_STYLES As String = "QueryExceptionsStyles"
  Public Const ELEMENT_QUERY_EXCEPTION_MAX_STYLE As String = "QueryExceptionMaxStyle"
  Public Const ELEMENT_QUERY_EXCEPTION_MIN_STYLE As String = "QueryExceptionMinStyle"
  Public Const ELEMENT_QUERY_EXCEPTION_MAX_VALUE As String = "QueryExceptionMaxValue"
  Public Const ELEMENT_QUERY_EXCEPTION_MIN_VALUE As String = "QueryExceptionMinValue"
  Public Const ELEMENT_QUERY_EXCEPTION_EMPTY_CELLS As String = "QueryExceptionEmptyCells"
  Public Const ELEMENT_QUERY_MEASURES_STYLES As String = "QueryMeasuresStyles"
  Public Const ELEMENT_QUERY_MEMBERS_STYLES As String = "QueryMembersStyles"
  'Axes
  Public Const ELEMENT_QUERY_ROW_AXIS As String = "QueryRowAxis"
  Public Const ELEMENT_QUERY_COLUMN_AXIS As String = "QueryColumnAxis"
  Public Const ELEMENT_QUERY_FILTER_AXIS As String = "QueryFilterAxis"
  Public Const ELEMENT_QUERY_DATA_AXIS As String = "QueryDataAxis"
  Public Const ELEMENT_QUERY_MEASURE_AXIS As String = "QueryMeasureAxis"
  ''' <summary>
  ''' The text keeps the "Heirarchies" spelling, as do ELEMENT_QUERY_AXIS_HEIRARCHY and the
  ''' HeirarchyName attributes. Documents already written with it match only while the text stays
  ''' exactly the same.
  ''' </summary>
  Public Const ELEMENT_QUERY_AXIS_HEIRARCHIES As String = "QueryAxisHeirarchies"
  Public Const ELEMENT_QUERY_AXIS_LEVELS As String = "QueryAxisLevels"
  Public Const ELEMENT_QUERY_AXIS_MEMBERS As String = "QueryAxisMembers"
  ''' <summary>
  ''' QAMS and QAM are short alternatives to QueryAxisMembers and QueryAxisMember. The texts differ,
  ''' so a reader that checks only one form misses entries written in the other.
  ''' </summary>
  Public Const ELEMENT_QUERY_AXIS_MEMBERS_NEW As String = "QAMS"
  Public Const ELEMENT_QUERY_AXIS_FUNCTIONS As String = "QueryAxisFunctions"
  Public Const ELEMENT_QUERY_AXIS_FUNCTION_PARAMETERS As String = "QueryAxisFunctionParameters"
  Public Const ELEMENT_QUERY_INTERNAL_QUERY As String = "QueryInternalQuery"
  Public Const ELEMENT_QUERY_HISTORY As String = "QueryHistory"
  Public Const ELEMENT_QUERY_PROPERTY As String = "QueryProperty"
  Public Const ELEMENT_QUERY_AXIS_MEMBER As String = "QueryAxisMember"
  ''' <summary>
  ''' This is the singular partner of QAMS; the long form is ELEMENT_QUERY_AXIS_MEMBER, two lines
  ''' above.
  ''' </summary>
  Public Const ELEMENT_QUERY_AXIS_MEMBER_NEW As String = "QAM"
  Public Const ELEMENT_QUERY_AXIS_FUNCTION As String = "QueryAxisFunction"
  Public Const ELEMENT_QUERY_AXIS_FUNCTION_PARAMETER As String = "QueryAxisFunctionParameter"
  Public Const ELEMENT_QUERY_AXIS_HEIRARCHY As String = "QueryAxisHeirarchy"
  Public Const ELEMENT_QUERY_AXIS_LEVEL As String = "QueryAxisLevel"
  Public Const ELEMENT_QUERY_PARAMETER As String = "QueryParameter"
  ''' <summary>
  ''' The substitution MDX command has its own element name, distinct from the general
  ''' ELEMENT_MDX_COMMAND text "MdxCommand".
  ''' </summary>
  Public Const ELEMENT_QUERY_PARAMETER_SUBSTITUTION_LISTS As String = "QueryParameterSubstitutionLists"
  Public Const ELEMENT_QUERY_PARAMETER_SUBSTITUTION_LIST As String = "QueryParameterSubstitutionList"
  Public Const ELEMENT_QUERY_PARAMETER_SUBSTITUTION_MDX_COMMAND As String = "QueryParameterSubstitutionMdxCommand"
  ''' <summary>
  ''' Layouts repeat the Groups, Group, Panels and Panel naming used for dashboards and static
  ''' reports.
  ''' </summary>
  Public Const ELEMENT_QUERY_LAYOUT As String = "QueryLayout"
  Public Const ELEMENT_QUERY_LAYOUT_GROUPS As String = "QueryLayoutGroups"
  Public Const ELEMENT_QUERY_LAYOUT_GROUP As String = "QueryLayoutGroup"
  Public Const ELEMENT_QUERY_LAYOUT_PANELS As String = "QueryLayoutPanels"
  Public Const ELEMENT_QUERY_LAYOUT_PANEL As String = "QueryLayoutPanel"
  Public Const ELEMENT_QUERY_DOCUMENT_GROUPS As String = "QueryDocumentGroups"
  Public Const ELEMENT_QUERY_DOCUMENT_GROUP As String = "QueryDocumentGroup"
  'Document/Dashboard
  'Layouts
  Public Const ELEMENT_QUERY_DOCUMENT_PANELS As String = "QueryDocumentPanels"
  Public Const ELEMENT_QUERY_DOCUMENT_PANEL As String = "QueryDocumentPanel"

  'Time dimesion
  Public Const ELEMENT_PARALLEL_PERIODS As String = "ParallelPeriods"
  Public Const ELEMENT_PERIODS_TO_DATES As String = "PeriodsToDates"
  Public Const ELEMENT_PARALLEL_PERIOD As String = "ParallelPeriod"
  Public Const ELEMENT_PERIODS_TO_DATE As String = "PeriodsToDate"
  ''' <summary>
  ''' The constant name reads ATTRIBUT, without the final E, and must be referenced that way; its
  ''' text is the plain "Lag".
  ''' </summary>
  Public Const ATTRIBUT_LAG As String = "Lag"

  Public Const ELEMENT_PROPERTIES As String = "Properties"
  Public Const ELEMENT_PROPERTY As String = "Property"
  'RegisteredServer
  Public Const ELEMENT_SERVERS As String = "Servers"
  Public Const ELEMENT_SERVER As String = "Server"
  Public Const ELEMENT_DATABASE As String = "Database"
  Public Const ELEMENT_CUBE As String = "Cube"
  Public Const ELEMENT_CONNECTION_STRING As String = "ConnectionString"
  Public Const ELEMENT_MDX_COMMAND As String = "MdxCommand"

  ''' <summary>
  ''' The CubeView dimension and measure constants reuse the texts of ELEMENT_DIMENSIONS,
  ''' ELEMENT_DIMENSION, ELEMENT_MEASURES and ELEMENT_MEASURE. Only the parent element tells the two
  ''' kinds apart.
  ''' </summary>
  Public Const ELEMENT_CUBEVIEWS As String = "CubeViews"
  Public Const ELEMENT_CUBEVIEW As String = "CubeView"
  Public Const ELEMENT_CUBEVIEW_DIMENSIONS As String = "Dimensions"
  Public Const ELEMENT_CUBEVIEW_DIMENSION As String = "Dimension"
  Public Const ELEMENT_CUBEVIEW_MEASURES As String = "Measures"
  Public Const ELEMENT_CUBEVIEW_MEASURE As String = "Measure"


  'Users
  Public Const ELEMENT_DESIGNERS As String = "Designers"
  Public Const ELEMENT_EDITORS As String = "Editors"
  Public Const ELEMENT_DOCUMENTS As String = "Documents"
  Public Const ELEMENT_DASHBOARDS As String = "Dashboards"

  ''' <summary>
  ''' These seven generic attribute names are all lower case, while the attribute names that follow
  ''' are Pascal case. XML treats "name" and "Name" as different attributes, so the case must stay
  ''' as written.
  ''' </summary>
  Public Const ATTRIBUTE_TYPE As String = "type"
  Public Const ATTRIBUTE_NAME As String = "name"
  Public Const ATTRIBUTE_CAPTION As String = "caption"
  Public Const ATTRIBUTE_LOCATION As String = "location"
  Public Const ATTRIBUTE_DESCRIPTION As String = "description"
  Public Const ATTRIBUTE_VALUE As String = "value"
  Public Const ATTRIBUTE_ACCOUNT As String = "account"
  'Queryproperty
  Public Const ATTRIBUTE_DISPLAY As String = "Display"
  ''' <summary>
  ''' "Key" is also the text of ATTRIBURE_CUBEVIEW_KEY, so both constants read and write the same
  ''' attribute name.
  ''' </summary>
  Public Const ATTRIBUTE_KEY As String = "Key"
  'Table property
  Public Const ATTRIBUTE_DISCARD_EMPTY_ROWS As String = "DiscardEmptyRows"
  Public Const ATTRIBUTE_DISCARD_EMPTY_COLUMNS As String = "DiscardEmptyColumns"
  Public Const ATTRIBUTE_ALLOW_DISTINCT_MEMBERS As String = "AllowOnlyDistinctMembers"
  Public Const ATTRIBUTE_MEASURE_IN_COLUMN As String = "MeasureInColumn"
  Public Const ATTRIBUTE_AUTO_EXECUTION As String = "AutoExecution"
  Public Const ATTRIBUTE_SHOW_2D_GRAPH As String = "Show2DGraph"
  'Graph property
  Public Const ATTRIBUTE_SHOW_CURRENT_MEMBER_GRAPH As String = "ShowCurrentmemberGraph"
  Public Const ATTRIBUTE_TABLE_DISPLAY_MODE As String = "TableDisplayMode"
  Public Const ATTRIBUTE_TABLE_RESULTS_DISPLAY As String = "TableResultsDisplay"
  Public Const ATTRIBUTE_PANEL_TYPE As String = "PanelType"
  Public Const ATTRIBUTE_DOCUMENT_TYPE As String = "DocumentType"
  'name="DiscardEmptyRows"
  Public Const ATTRIBUTE_TABLE_ROW_HEADER_STYLE As String = "TableRowHeaderStyle"
  Public Const ATTRIBUTE_TABLE_COLUMN_HEADER_STYLE As String = "TableColumnHeaderStyle"
  Public Const ATTRIBUTE_TABLE_DATA_STYLE As String = "DataStyle"
  'For Croped cube
  Public Const ATTRIBUTE_TABLE_EXTRA_ROW_HEADER_STYLE As String = "TableExtraRowHeaderStyle"
  Public Const ATTRIBUTE_TABLE_EXTRA_COLUMN_HEADER_STYLE As String = "TableExtraColumnHeaderStyle"
  Public Const ATTRIBUTE_TABLE_EMPTY_HEADER_STYLE As String = "TableEmptyHeaderStyle"
  Public Const ATTRIBUTE_TABLE_EMPTY_DATA_STYLE As String = "TableEmptyDataStyle"

  'Calculations
  Public Const ATTRIBUTE_TABLE_EMPTY_AREA_STYLE As String = "EmptyArea"
  ''' <summary>
  ''' From here through ATTRIBUTE_TABLE_SUBTOTAL_STYLE, the 21 texts are exactly the names of
  ''' TableStyle members 6 to 26. For example, TableStyle.QueryMaxStyle.ToString() returns
  ''' "QueryMaxStyle", equal to ATTRIBUTE_TABLE_MAX_STYLE. Renaming one side without the other ends
  ''' that equality.
  ''' </summary>
  Public Const ATTRIBUTE_TABLE_SUMS_RIGHT_STYLE As String = "QuerySumsRightStyle"
  Public Const ATTRIBUTE_TABLE_SUMS_BOTTOM_STYLE As String = "QuerySumsBottomStyle"
  Public Const ATTRIBUTE_TABLE_SUMS_RIGHT_BOTTOM_STYLE As String = "QuerySumsRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SET_RIGHT_STYLE As String = "QueryPercentInSetRightStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SET_BOTTOM_STYLE As String = "QueryPercentInSetBottomStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SET_RIGHT_BOTTOM_STYLE As String = "QueryPercentInSetRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_STYLE As String = "QueryPercentInSeriesRightStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_BOTTOM_STYLE As String = "QueryPercentInSeriesBottomStyle"
  Public Const ATTRIBUTE_TABLE_PERCENT_IN_SERIES_RIGHT_BOTTOM_STYLE As String = "QueryPercentInSeriesRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_MAX_STYLE As String = "QueryMaxStyle"
  Public Const ATTRIBUTE_TABLE_MIN_STYLE As String = "QueryMinStyle"
  Public Const ATTRIBUTE_TABLE_AVERAGE_RIGHT_STYLE As String = "QueryAverageRightStyle"
  Public Const ATTRIBUTE_TABLE_AVERAGE_BOTTOM_STYLE As String = "QueryAverageBottomStyle"
  Public Const ATTRIBUTE_TABLE_AVERAGE_RIGHT_BOTTOM_STYLE As String = "QueryAverageRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_RANK_RIGHT_STYLE As String = "QueryRankRightStyle"
  Public Const ATTRIBUTE_TABLE_RANK_BOTTOM_STYLE As String = "QueryRankBottomStyle"
  Public Const ATTRIBUTE_TABLE_RANK_RIGHT_BOTTOM_STYLE As String = "QueryRankRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_DIFFERENCE_RIGHT_STYLE As String = "QueryDifferenceRightStyle"
  Public Const ATTRIBUTE_TABLE_DIFFERENCE_BOTTOM_STYLE As String = "QueryDifferenceBottomStyle"
  Public Const ATTRIBUTE_TABLE_DIFFERENCE_RIGHT_BOTTOM_STYLE As String = "QueryDifferenceRightBottomStyle"
  Public Const ATTRIBUTE_TABLE_SUBTOTAL_STYLE As String = "QuerySubtotalStyle"
  'Common properties
  Public Const ATTRIBUTE_TABLE_ROW_HEADER_LENGTH As String = "TableRowHeaderLength"
  Public Const ATTRIBUTE_TABLE_COLUMN_HEADER_LENGTH As String = "TableColumnHeaderLength"
  'Graphs
  Public Const ATTRIBUTE_GRAPH_TYPE As String = "GraphType"
  Public Const ATTRIBUTE_GRAPH_SHOW_LEGEND As String = "GraphShowLegend"
  Public Const ATTRIBUTE_GRAPH_SHOW_LABELS As String = "GraphShowLabels"
  Public Const ATTRIBUTE_GRAPH_SHOW_LABELS_X As String = "GraphShowLabelsX"
  Public Const ATTRIBUTE_GRAPH_SHOW_LABELS_Y As String = "GraphShowLabelsY"
  Public Const ATTRIBUTE_GRAPH_SHOW_INVERTED As String = "GraphShowInverted"
  Public Const ATTRIBUTE_GRAPH_SHOW_OUTLINE As String = "GraphShowOutline"
  Public Const ATTRIBUTE_GRAPH_SHOW_STACKED As String = "GraphShowStacked"
  Public Const ATTRIBUTE_GRAPH_DRAW_GRADIENT As String = "GraphDrawGradient"
  Public Const ATTRIBUTE_GRAPH_DRAW_HATCHED As String = "GraphDrawHatched"
  Public Const ATTRIBUTE_GRAPH_GRID_LINES_AXIS_X As String = "GraphGridLinesAxisX"
  Public Const ATTRIBUTE_GRAPH_GRID_LINES_AXIS_Y As String = "GraphGridLinesAxisY"

  ''' <summary>
  ''' Reversal and visibility are kept separately for the X axis and the Y axis, under four distinct
  ''' names.
  ''' </summary>
  Public Const ATTRIBUTE_GRAPH_AXIS_X_REVERSED As String = "GraphAxisXReversed"
  Public Const ATTRIBUTE_GRAPH_AXIS_X_VISIBLE As String = "GraphAxisXVisible"
  Public Const ATTRIBUTE_GRAPH_AXIS_Y_REVERSED As String = "GraphAxisYReversed"
  Public Const ATTRIBUTE_GRAPH_AXIS_Y_VISIBLE As String = "GraphAxisYVisible"

  Public Const ATTRIBUTE_GRAPH_SHOW_3D As String = "GraphShow3D"
  Public Const ATTRIBUTE_GRAPH_SHOW_3D_DEPTH As String = "GraphShow3DDepth"
  Public Const ATTRIBUTE_GRAPH_SHOW_3D_ELEVATION As String = "GraphShow3DElevation"
  Public Const ATTRIBUTE_GRAPH_SHOW_3D_ROTATION As String = "GraphShow3DRotation"
  Public Const ATTRIBUTE_GRAPH_SHOW_3D_SHADING As String = "GraphShow3DShading"

  Public Const ATTRIBUTE_GRAPH_CLUSTER_OVERLAP As String = "GraphClusterOverlap"
  Public Const ATTRIBUTE_GRAPH_CLUSTER_WIDTH As String = "GraphClusterWidth"
  Public Const ATTRIBUTE_GRAPH_OFFSET As String = "GraphOffset"
  Public Const ATTRIBUTE_GRAPH_LAST_MEASURE As String = "GraphLastMeasure"
  Public Const ATTRIBUTE_GRAPH_SCHEMA_NAME As String = "GraphSchemaName"

  ''' <summary>
  ''' Both values are wrapped in parentheses, so a check for them must compare the full text,
  ''' brackets included.
  ''' </summary>
  Public Const ATTRIBUTE_VALUE_UNKNOWN As String = "(Unknown)"
  Public Const ATTRIBUTE_VALUE_NOT_APPLICABLE As String = "(Not Applicable)"
  'AxisOption
  'name="MeasuresAxisPosition"
  Public Const ATTRIBUTE_MEASURE_AXIS_POSITION As String = "MeasuresAxisPosition"
  Public Const ATTRIBUTE_MEASURE_NOT_SPECIFIED As String = "MeasureNotSpecified"
  Public Const ATTRIBUTE_ROW As String = "Row"
  Public Const ATTRIBUTE_COLUMN As String = "Column"
  Public Const ATTRIBUTE_FIXED_ROW_COUNT As String = "FixedRowCount"
  Public Const ATTRIBUTE_FIXED_COLUMN_COUNT As String = "FixedColumnCount"
  Public Const ATTRIBUTE_ROW_COUNT As String = "RowCount"
  Public Const ATTRIBUTE_COLUMN_COUNT As String = "ColumnCount"
  Public Const ATTRIBUTE_MEASURES As String = "Measures"
  Public Const ATTRIBUTE_DIMENSION_NAME As String = "DimensionName"
  ''' <summary>
  ''' The texts read "HeirarchyName" and "HeirarchyUniqueName" although the constant names say
  ''' HIERARCHY. Code refers to the constants, but stored documents carry the text.
  ''' </summary>
  Public Const ATTRIBUTE_HIERARCHY_NAME As String = "HeirarchyName"
  Public Const ATTRIBUTE_DIMENSION_UNIQUE_NAME As String = "DimensionUniqueName"
  Public Const ATTRIBUTE_HIERARCHY_UNIQUE_NAME As String = "HeirarchyUniqueName"
  Public Const ATTRIBUTE_LEVEL_UNIQUE_NAME As String = "LevelUniqueName"
  Public Const ATTRIBUTE_LEVEL_CAPTION As String = "LevelCaption"
  Public Const ATTRIBUTE_MEMBER_CAPTION As String = "MemberCaption"
  Public Const ATTRIBUTE_MEMBER_UNIQUE_NAME As String = "MemberUniqueName"
  Public Const ATTRIBUTE_MEMBER_FULL_NAME As String = "MemberFullName"
  ''' <summary>
  ''' UniqueName is written with a capital N. The CubeView attributes further down use "Uniquename",
  ''' which XML treats as a different name.
  ''' </summary>
  Public Const ATTRIBUTE_UNIQUE_NAME As String = "UniqueName"
  Public Const ATTRIBUTE_LEVEL_DEPTH As String = "LevelDepth"
  Public Const ATTRIBUTE_DRILL_TYPE As String = "DrillType"
  Public Const ATTRIBUTE_CELL_INDEX As String = "CellIndex"
  ''' <summary>
  ''' CI, CV, CFV and CMC are short alternatives to CellIndex, CellValue, CellFormattedValue and
  ''' CellMeasureCaption. CellNote and CellMeasure have no short form among these constants.
  ''' </summary>
  Public Const ATTRIBUTE_CELL_INDEX_NEW As String = "CI"
  Public Const ATTRIBUTE_CELL_VALUE As String = "CellValue"
  Public Const ATTRIBUTE_CELL_VALUE_NEW As String = "CV"
  Public Const ATTRIBUTE_CELL_FORMATTED_VALUE As String = "CellFormattedValue"
  Public Const ATTRIBUTE_CELL_FORMATTED_VALUE_NEW As String = "CFV"
  Public Const ATTRIBUTE_CELL_NOTE As String = "CellNote"
  Public Const ATTRIBUTE_CELL_MEASURE As String = "CellMeasure"
  Public Const ATTRIBUTE_CELL_MEASURE_CAPTION As String = "CellMeasureCaption"
  Public Const ATTRIBUTE_CELL_MEASURE_CAPTION_NEW As String = "CMC"
  ''' <summary>
  ''' Direction is a separate name from PANEL_DIRECTION, whose text is PanelDirection.
  ''' </summary>
  Public Const ATTRIBUTE_DIRECTION As String = "Direction"
  'CubeView options
  Public Const ATTRIBURE_CUBEVIEW_SELECTED As String = "Selected"
  Public Const ATTRIBURE_CUBEVIEW_KEY As String = "Key" 'old ATTRIBUTE_DISPLAY
  ''' <summary>
  ''' The dimension constant and the measure constant hold the same text, "Uniquename", so one
  ''' attribute name serves both elements.
  ''' </summary>
  Public Const ATTRIBURE_CUBEVIEW_DIMENSION_UNIQUENAME As String = "Uniquename"
  Public Const ATTRIBURE_CUBEVIEW_MEASURE_UNIQUENAME As String = "Uniquename"
  'Stylesheets
  'Default XML Encoding to use
  Public Const XML_ENCODING_UTF8 As String = "UTF-8" 'UCS (Universal Multiple-Octet Coded Character Set) Transformation Format, 8-bit
  ''' <summary>
  ''' A header that declares UTF-16 must be followed by bytes that really are UTF-16, or a parser
  ''' will fail or misread the content.
  ''' </summary>
  Public Const XML_ENCODING_UTF16 As String = "UTF-16" 'UCS (Universal Multiple-Octet Coded Character Set) Transformation Format, 16-bit
  Public Const XML_ENCODING_WINDOWS_1250 As String = "Windows-1250" 'Microsoft Windows Codepage 1250 (Central Europe)
  Public Const XML_ENCODING_WINDOWS_1252 As String = "Windows-1252" 'Microsoft Windows Codepage 1252 (Western Europe)
  Public Const XML_ENCODING_ISO_10646_UCS_2 As String = "ISO-10646-UCS-2" 'ISO 10646, UCS-2
  Public Const XML_ENCODING_ISO_10646_UCS_4 As String = "ISO-10646-UCS-4" 'ISO 10646, UCS-4
  Public Const XML_ENCODING_ISO_8859_1 As String = "ISO-8859-1" 'ISO 8859-1:1998 (Latin-1; Western Europe)
  Public Const XML_ENCODING_ISO_8859_2 As String = "ISO-8859-2" 'ISO 8859-2:1999 (Latin-2; Central Europe)
  Public Const XML_ENCODING_ISO_8859_3 As String = "ISO-8859-3" 'ISO 8859-3:1999 (Latin-3; South Europe)
  Public Const XML_ENCODING_ISO_8859_4 As String = "ISO-8859-4" 'ISO 8859-4:1998 (Latin-4; North Europe)
  Public Const XML_ENCODING_ISO_8859_5 As String = "ISO-8859-5" 'ISO 8859-5:1999 (Latin/Cyrillic)
  Public Const XML_ENCODING_ISO_8859_6 As String = "ISO-8859-6" 'ISO 8859-6:1999 (Latin/Arabic)
  Public Const XML_ENCODING_ISO_8859_7 As String = "ISO-8859-7" 'ISO 8859-7:1987 (Latin/Greek)
  Public Const XML_ENCODING_ISO_8859_8 As String = "ISO-8859-8" 'ISO 8859-8:1999 (Latin/Hebrew)
  Public Const XML_ENCODING_ISO_8859_9 As String = "ISO-8859-9" 'ISO 8859-9:1999 (Latin-5; Turkey)
  ''' <summary>
  ''' The three JIS X 0208 constants name three different encodings of the same character set:
  ''' ISO-2022-JP, Shift_JIS and EUC-JP.
  ''' </summary>
  Public Const XML_ENCODING_JIS_X_0208_1997_ISO_JP As String = "ISO-2022-JP" 'JIS X 0208-1997
  Public Const XML_ENCODING_JIS_X_0208_1997_SHIFT_JIS As String = "Shift_JIS" 'JIS X 0208-1997
  Public Const XML_ENCODING_JIS_X_0208_1997_EUC_JP As String = "EUC-JP" 'JIS X 0208-1997
  ''' <summary>
  ''' This is a separate literal equal to XML_ENCODING_UTF16, so changing XML_ENCODING_UTF16 does
  ''' not change the default.
  ''' </summary>
  Public Const XML_ENCODING_DEFAULT As String = "UTF-16"

  'XML Data Types
  Public Const XML_DATATYPE_STRING As String = "string" 'Variable-length String data
  Public Const XML_DATATYPE_CHAR As String = "char" 'A single character
  Public Const XML_DATATYPE_INTEGER As String = "int" 'Integer numeric data (in one byte)
  Public Const XML_DATATYPE_FLOAT As String = "float" 'Floating point numeric data, either floating point or base 10 exponents, in one byte (The XSL behaviour is ambiguous)
  Public Const XML_DATATYPE_NUMBER As String = "number" 'Numeric data
  Public Const XML_DATATYPE_CURRENCY As String = "fixed.14.4" 'Currency, maximum of 18 digits in total, of which a maximum of 4 digits can be to the right of the decimal point (15.4 in the IF statement)
  Public Const XML_DATATYPE_DATE As String = "date" 'Date in ISO8601 format, follows range of 1 January of the year 1 to 31 December of the year 9999
  Public Const XML_DATATYPE_DATE_TZ As String = "date.tz" 'Date in ISO8601 format, follows range of 1 January of the year 1 to 31 December of the year 9999
  Public Const XML_DATATYPE_TIME As String = "time" 'Time, range of 00:00:00.000 and 23:59:59.999
  Public Const XML_DATATYPE_TIME_TZ As String = "time.tz" 'Time, range of 00:00:00.000-12:00 and 23:59:59.999+14:00
  Public Const XML_DATATYPE_DATETIME As String = "dateTime" 'Date in ISO8601 format
  Public Const XML_DATATYPE_DATETIME_TZ As String = "dateTime.tz" 'Date in ISO8601 format followed by a T character then the time in ISO8601 format
  Public Const XML_DATATYPE_BOOLEAN As String = "boolean" 'Boolean(True/False)
  Public Const XML_DATATYPE_BIN_BASE64 As String = "bin.base64" 'MIME style Base64 encoded binary BLOB. In Base64 arbitary binary data is represented in 7-bit ASCII, in groups of six bits. This increases the data size by around 25%.
  Public Const XML_DATATYPE_BIN_HEX As String = "bin.hex" 'Hex encoded binary data. This is best for short binary data such as Global Unique Identifiers.
  Public Const XML_DATATYPE_URI As String = "uri" 'Universal Resource Identifiers
  Public Const XML_DATATYPE_UUID As String = "uuid" 'Unique identifier. A hexadecimal number which does not contain embedded semantic information. The value can be generated using GUIDGEN or UUIDGEN.
  Public Const XML_DATATYPE_ID As String = "id" 'ID (Identifier). A string which identifies a specific element. If multiple elements have the same ID the XML is invalid.
  Public Const XML_DATATYPE_IDREF As String = "idref" 'Reference to an ID. Typically used to indicate a relationship of some kind between a child and parent element, or to add annotation.
  Public Const XML_DATATYPE_IDREFS As String = "idrefs" 'Multiple references to an ID, separated by white space.
  Public Const XML_DATATYPE_NAME_TOKEN As String = "nmtoken" 'XML name token, see XML web site.
  Public Const XML_DATATYPE_NAME_TOKENS As String = "nmtokens" 'XML name tokens, see XML web site.
  Public Const XML_DATATYPE_ENUMERATION As String = "enumeration" 'Enumerated list. See below for an example of an enumerated list.
  Public Const XML_DATATYPE_COLLECTION As String = "collection" 'Collection (Single- or Multi-values Field)
  ''' <summary>
  ''' This is a separate literal equal to XML_DATATYPE_STRING, so the two can drift apart if only
  ''' one is edited.
  ''' </summary>
  Public Const XML_DATATYPE_DEFAULT As String = "string"

  ''' <summary>
  ''' The declaration wraps its values in single quotes, so the encoding put in for
  ''' &lt;EncodingType&gt; must not contain one. Replacing it with XML_ENCODING_UTF8 gives &lt;?xml
  ''' version='1.0' encoding='UTF-8'?&gt;, which must be the very first text of the document.
  ''' </summary>
  Public Const XML_START_HEADER_TEMPLATE As String = "<?xml version='1.0' encoding='<EncodingType>'?>"
  ''' <summary>
  ''' Replacing &lt;StylesheetType&gt; with text/xsl and &lt;StylesheetLocation&gt; with a file path
  ''' yields a processing instruction that names the stylesheet. It must come after the declaration
  ''' built from XML_START_HEADER_TEMPLATE.
  ''' </summary>
  Public Const XML_STYLESHEET_HEADER_TEMPLATE As String = "<?xml-stylesheet type='<StylesheetType>' href='<StylesheetLocation>'?>"

  'XML symbols
  Public Const XML_TAG_START As String = "<"
  ''' <summary>
  ''' "/&gt;" ends a self-closing element, as in &lt;Root/&gt;. It differs from TAG_END, "&lt;/",
  ''' which begins a separate end tag.
  ''' </summary>
  Public Const XML_TAG_END As String = "/>"
  ''' <summary>
  ''' These five strings are the predefined XML entities for &lt;, &gt;, &amp;, ' and ". When
  ''' escaping text, replace &amp; with XML_AMPERSAND first. If &lt; were replaced first, its
  ''' &amp;lt; would then become &amp;amp;lt; and read back as the literal text &amp;lt;.
  ''' </summary>
  Public Const XML_LEFT_BRACKET As String = "&lt;"
  Public Const XML_RIGHT_BRACKET As String = "&gt;"
  Public Const XML_AMPERSAND As String = "&amp;"
  Public Const XML_SINGLE_QUOTE As String = "&apos;"
  Public Const XML_DOUBLE_QUOTE As String = "&quot;"
  ''' <summary>
  ''' Replacing ElementName in both templates with ELEMENT_ROOT gives &lt;Root&gt; and
  ''' &lt;/Root&gt;. The word occurs once in each template, so one Replace call fills it.
  ''' </summary>
  Public Const XML_ELEMENT_START_TEMPLATE As String = "<ElementName>"
  Public Const XML_ELEMENT_END_TEMPLATE As String = "</ElementName>"

  'XML tags
  Public Const XML_TAG_CDATA_START_INCOMPLETE As String = "<![CDATA["
  Public Const XML_TAG_CDATA_END_INCOMPLETE As String = "]]>"


  'XPath
  Public Const XPATH_ELEMNET_QUERY_EXCEPTION As String = "//QueryEditor/QueryExceptionsStyles/QueryAxisMember[MemberUniqueName = '{0}']"

End Class
