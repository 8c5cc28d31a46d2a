' Holds a flat catalogue of string constants, each naming an .ico file, most in the form
' Category.Item.ico with a category such as Edit., Olap., Graphs. or KPI. The class has no methods
' and no state. Other code reads a value as Icons.NAME, and the compiler copies the literal into
' that code. Some identifiers do not carry the same words or category as their value, so read the
' string before assuming which file a constant names.
Imports System.Resources



Namespace Controls.MSOlap80.AdomdControlBase

''' <summary>
''' Friend keeps every constant inside this assembly, and Const members are implicitly Shared, so no
''' Icons instance is needed to read them. Constants from here down to Table.SubTotals have no As
''' clause and take the String type from their literal. The KPI block at the end declares As String
''' outright. Both forms give plain string constants.
''' </summary>
Friend Class Icons

#Region " Document Icons "

    ''' <summary>
    ''' Each of the three set-operation values names its own Sets. file, so changing one leaves the
    ''' other two untouched.
    ''' </summary>
    Friend Const ICON_RESOURCE_SETS_DIFFERENCE = "Sets.Difference.ico"
    Friend Const ICON_RESOURCE_SETS_INTERSECT = "Sets.Intersect.ico"
    Friend Const ICON_RESOURCE_SETS_UNION = "Sets.Union.ico"

    ''' <summary>
    ''' Four of these values add an item after the Mail. prefix, while ICON_RESOURCE_MAIL is just
    ''' Mail.ico. ICON_RESOURCE_TOOL_TIPS sits in this group, but its value uses the Misc. prefix.
    ''' </summary>
    Friend Const ICON_RESOURCE_MAIL_ADDRESSBOOK = "Mail.Addressbook.ico"
    Friend Const ICON_RESOURCE_MAIL_ATTACH = "Mail.Attach.ico"
    Friend Const ICON_RESOURCE_MAIL = "Mail.ico"
    Friend Const ICON_RESOURCE_MAIL_EXCEL = "Mail.Excel.ico"
    Friend Const ICON_RESOURCE_TOOL_TIPS = "Misc.ToolTips.ico"

    ''' <summary>
    ''' Three dialog-button values share the Button. prefix, one file per button.
    ''' </summary>
    Friend Const ICON_RESOURCE_BUTTON_HELP = "Button.Help.ico"
    Friend Const ICON_RESOURCE_BUTTON_OK = "Button.OK.ico"
    Friend Const ICON_RESOURCE_BUTTON_CANCEL = "Button.Cancel.ico"

    ''' <summary>
    ''' Nine General. values. General.History.ico is a different file from CubeHistoryArea.ico
    ''' further down. General.Repository.ico and General.LocalRepository.ico are also separate from
    ''' the two Repository. values that follow.
    ''' </summary>
    Friend Const ICON_RESOURCE_FAVORITES = "General.Favorites.ico"
    Friend Const ICON_RESOURCE_HISTORY = "General.History.ico"
    Friend Const ICON_RESOURCE_INTERNET = "General.Internet.ico"
    Friend Const ICON_RESOURCE_REPOSITORY = "General.Repository.ico"
    Friend Const ICON_RESOURCE_SOLUTION = "General.Solution.ico"
    Friend Const ICON_RESOURCE_ABC_ANALYSIS = "General.ABCAnalysis.ico"
    Friend Const ICON_RESOURCE_LOCAL_REPOSITORY = "General.LocalRepository.ico"
    Friend Const ICON_RESOURCE_ABC_SIMULATION = "General.ABCSimulation.ico"
    Friend Const ICON_RESOURCE_COMMENT = "General.Comment.ico"

    ''' <summary>
    ''' The root and file values use their own Repository. prefix, so they do not share a file with
    ''' ICON_RESOURCE_REPOSITORY.
    ''' </summary>
    Friend Const ICON_RESOURCE_REPOSITORY_ROOT = "Repository.Root.ico"
    Friend Const ICON_RESOURCE_REPOSITORY_FILE = "Repository.File.ico"

    ''' <summary>
    ''' Connected and Unknown match the Network.ServerConnected and Network.ServerUnknown values
    ''' only in wording; each names its own Cube. file.
    ''' </summary>
    Friend Const ICON_RESOURCE_CUBE_CONNECTED = "Cube.Connected.ico"
    Friend Const ICON_RESOURCE_CUBE_UNKNOWN = "Cube.Unknown.ico"

    ''' <summary>
    ''' The data source and its view are two separate Data. files, differing only in the View
    ''' suffix.
    ''' </summary>
    Friend Const ICON_RESOURCE_DATA_SOURCE = "Data.DataSource.ico"
    Friend Const ICON_RESOURCE_DATA_SOURCE_VIEW = "Data.DataSourceView.ico"

    ''' <summary>
    ''' Five AddTo targets: rows, columns, filter, measures and member property. The MoveTo set
    ''' below covers only rows, columns and filter.
    ''' </summary>
    Friend Const ICON_RESOURCE_DATA_ADD_TO_ROWS = "Data.AddToRows.ico"
    Friend Const ICON_RESOURCE_DATA_ADD_TO_COLUMNS = "Data.AddToColumns.ico"
    Friend Const ICON_RESOURCE_DATA_ADD_TO_FILTER = "Data.AddToFilter.ico"
    Friend Const ICON_RESOURCE_DATA_ADD_TO_MEASURES = "Data.AddToMeasures.ico"
    Friend Const ICON_RESOURCE_DATA_ADD_TO_MEMBER_PROPERTY = "Data.AddToMemberProperty.ico"

    ''' <summary>
    ''' MoveUp and MoveDown are Data. values, distinct from the Edit.Move* navigation values further
    ''' down. ICON_RESOURCE_DATA_QUERY_FUNCTIONS has a plural identifier but maps to
    ''' Data.Function.ico, which is a separate file from Documents.Function.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_DATA_MOVE_DOWN = "Data.MoveDown.ico"
    Friend Const ICON_RESOURCE_DATA_MOVE_UP = "Data.MoveUp.ico"
    Friend Const ICON_RESOURCE_DATA_MOVE_TO_COLUMNS = "Data.MoveToColumns.ico"
    Friend Const ICON_RESOURCE_DATA_MOVE_TO_ROWS = "Data.MoveToRows.ico"
    Friend Const ICON_RESOURCE_DATA_MOVE_TO_FILTER = "Data.MoveToFilter.ico"
    Friend Const ICON_RESOURCE_DATA_SWAP_AXES = "Data.SwapAxes.ico"
    Friend Const ICON_RESOURCE_DATA_SEARCH_MEMBERS = "Data.SearchMembers.ico"
    Friend Const ICON_RESOURCE_DATA_MDX_COMMAND = "Data.MdxCommand.ico"
    Friend Const ICON_RESOURCE_DATA_QUERY_SETTINGS = "Data.QuerySettings.ico"
    Friend Const ICON_RESOURCE_DATA_QUERY_FUNCTIONS = "Data.Function.ico"
    Friend Const ICON_RESOURCE_DATA_AGGREGATION = "Data.Aggregation.ico"


    ''' <summary>
    ''' Twelve area values with no category prefix. Eleven follow the CubeXxxArea.ico pattern.
    ''' ICON_RESOURCE_CUBE_BROWSE_AREA breaks the pattern and maps to CubeStructure.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_CUBE_COLUMN_AREA = "CubeColumnArea.ico"
    Friend Const ICON_RESOURCE_CUBE_FILTER_AREA = "CubeFilterArea.ico"
    Friend Const ICON_RESOURCE_CUBE_HISTORY_AREA = "CubeHistoryArea.ico"
    Friend Const ICON_RESOURCE_CUBE_MEMBER_AREA = "CubeMemberArea.ico"
    Friend Const ICON_RESOURCE_CUBE_MEASURE_AREA = "CubeMeasureArea.ico"
    Friend Const ICON_RESOURCE_CUBE_MEMBER_PROPERTY_AREA = "CubeMemberPropertyArea.ico"
    Friend Const ICON_RESOURCE_CUBE_PARAMETER_AREA = "CubeParamaterArea.ico"
    Friend Const ICON_RESOURCE_CUBE_ROW_AREA = "CubeRowArea.ico"
    Friend Const ICON_RESOURCE_CUBE_SCRIPT_AREA = "CubeScriptArea.ico"
    Friend Const ICON_RESOURCE_CUBE_SETTINGS_AREA = "CubeSettingsArea.ico"
    Friend Const ICON_RESOURCE_CUBE_SET_FUNCTION_AREA = "CubeSetFunctionArea.ico"
    Friend Const ICON_RESOURCE_CUBE_BROWSE_AREA = "CubeStructure.ico"

    ''' <summary>
    ''' A single unprefixed value, kept apart from the area values above.
    ''' </summary>
    Friend Const ICON_RESOURCE_CUBE_PLAYER_ICON = "CubePlayerIcon.ico"

    ''' <summary>
    ''' CUBE_DOCUMENTS and CUBE_DOCUMENT are a plural/singular pair of distinct files. A lookup that
    ''' wants a collection node and one for a single item must pick the matching constant.
    ''' </summary>
    Friend Const ICON_RESOURCE_CUBE_DOCUMENTS = "Documents.CubeDocuments.ico"
    Friend Const ICON_RESOURCE_CUBE_DOCUMENT = "Documents.CubeDocument.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_FUNCTION = "Documents.Function.ico"

    ''' <summary>
    ''' ICON_RESOURCE_DOCUMENTS_MDX_PARAMETER is singular, but its value is
    ''' Documents.Parameters.ico. The other values here reuse the identifier's last word.
    ''' </summary>
    Friend Const ICON_RESOURCE_DOCUMENTS_MDX_DESIGNER = "Documents.MdxDesigner.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_MDX_EDITOR = "Documents.MdxEditor.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_OPEN = "Documents.Open.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_MDX_PARAMETER = "Documents.Parameters.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_WINDOW = "Documents.Window.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_RUN = "Documents.Run.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_VIEW = "Documents.View.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_VIEW_EDITOR = "Documents.ViewEditor.ico"

    ''' <summary>
    ''' Close and CloseAll are two files, so a single-document action and an all-documents action
    ''' can show different images.
    ''' </summary>
    Friend Const ICON_RESOURCE_DOCUMENTS_CLOSE = "Documents.Close.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_CLOSE_ALL = "Documents.CloseAll.ico"

    ''' <summary>
    ''' STATIC_REPORTS/STATIC_REPORT and NEWS_PAPERS/NEWS_PAPER form two more plural/singular pairs.
    ''' Documents.Filter.ico here differs from Olap.Filter.ico and Table.AddFilter.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_DOCUMENTS_STATIC_REPORT = "Documents.StaticReport.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_STATIC_REPORTS = "Documents.StaticReports.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_DASH_BOARD = "Documents.DashBoard.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_EXCEL = "Documents.Excel.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_ACROBAT = "Documents.Acrobat.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_HTML = "Documents.Html.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_NEWS_PAPERS = "Documents.NewsPapers.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_NEWS_PAPER = "Documents.NewsPaper.ico"
    Friend Const ICON_RESOURCE_DOCUMENTS_FILTER = "Documents.Filter.ico"


    ''' <summary>
    ''' Nine matrix layout values plus group and panel. In each matrix constant, the layout token
    ''' after MATRIX_ matches the value's Matrix token letter for letter: for example, 1Hx2V maps to
    ''' MultiDocument.Matrix1Hx2V.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_1Hx2V = "MultiDocument.Matrix1Hx2V.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_1x1H = "MultiDocument.Matrix1x1H.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_1x1V = "MultiDocument.Matrix1x1V.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_1x2V = "MultiDocument.Matrix1x2V.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_1x3 = "MultiDocument.Matrix1x3.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_2Hx1V = "MultiDocument.Matrix2Hx1V.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_2Vx1 = "MultiDocument.Matrix2Vx1.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_2x2 = "MultiDocument.Matrix2x2.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_MATRIX_3x1 = "MultiDocument.Matrix3x1.ico"
    ''' <summary>
    ''' The MultiDocument. group and panel files differ from the unprefixed AddGroup, AddPanel,
    ''' RemoveGroup and RemovePanel values further down.
    ''' </summary>
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_GROUP = "MultiDocument.Group.ico"
    Friend Const ICON_RESOURCE_MULTIDOCUMENT_PANEL = "MultiDocument.Panel.ico"


    ''' <summary>
    ''' Closed and opened folder states are a pair under File., so a caller can show either state.
    ''' </summary>
    Friend Const ICON_RESOURCE_FOLDER_CLOSED = "File.FolderClosed.ico"
    Friend Const ICON_RESOURCE_FOLDER_OPENED = "File.FolderOpened.ico"

    ''' <summary>
    ''' Four print-related values under File.; PrinterPicture and PrinterSetup are separate files
    ''' from Printer.
    ''' </summary>
    Friend Const ICON_RESOURCE_PAGE_SETUP = "File.PageSetup.ico"
    Friend Const ICON_RESOURCE_PRINTER = "File.Printer.ico"
    Friend Const ICON_RESOURCE_PRINTER_PICTURE = "File.PrinterPicture.ico"
    Friend Const ICON_RESOURCE_PRINTER_SETUP = "File.PrinterSetup.ico"

    ''' <summary>
    ''' Configuration and CloseApplication complete the File. group.
    ''' </summary>
    Friend Const ICON_RESOURCE_CONFIGURATION = "File.Configuration.ico"
    Friend Const ICON_RESOURCE_CLOSE_APPLICATION = "File.CloseApplication.ico"

    ''' <summary>
    ''' Seventeen Edit. values, down to ClearAll. Each identifier's last word appears unchanged in
    ''' its value, with SAVE_ALL mapping to SaveAll and CLEAR_ALL to ClearAll.
    ''' </summary>
    Friend Const ICON_RESOURCE_NEW = "Edit.New.ico"
    Friend Const ICON_RESOURCE_CUT = "Edit.Cut.ico"
    Friend Const ICON_RESOURCE_COPY = "Edit.Copy.ico"
    Friend Const ICON_RESOURCE_PASTE = "Edit.Paste.ico"
    Friend Const ICON_RESOURCE_DELETE = "Edit.Delete.ico"
    Friend Const ICON_RESOURCE_REFRESH = "Edit.Refresh.ico"
    Friend Const ICON_RESOURCE_PROPERTIES = "Edit.Properties.ico"
    Friend Const ICON_RESOURCE_RENAME = "Edit.Rename.ico"
    Friend Const ICON_RESOURCE_REPLACE = "Edit.Replace.ico"
    Friend Const ICON_RESOURCE_SAVE = "Edit.Save.ico"
    Friend Const ICON_RESOURCE_SAVE_ALL = "Edit.SaveAll.ico"
    Friend Const ICON_RESOURCE_STOP = "Edit.Stop.ico"
    Friend Const ICON_RESOURCE_FIND = "Edit.Find.ico"
    Friend Const ICON_RESOURCE_REDO = "Edit.Redo.ico"
    Friend Const ICON_RESOURCE_UNDO = "Edit.Undo.ico"
    Friend Const ICON_RESOURCE_OPEN = "Edit.Open.ico"
    Friend Const ICON_RESOURCE_CLEAR_ALL = "Edit.ClearAll.ico"
    ''' <summary>
    ''' Export and Import sit among the Edit. values but have no prefix; their values are just
    ''' Export.ico and Import.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_EXPORT = "Export.ico"
    Friend Const ICON_RESOURCE_IMPORT = "Import.ico"

    ''' <summary>
    ''' Record-navigation values under Edit.: first, last, previous and next each have their own
    ''' file.
    ''' </summary>
    Friend Const ICON_RESOURCE_MOVE_FIRST = "Edit.MoveFirst.ico"
    Friend Const ICON_RESOURCE_MOVE_LAST = "Edit.MoveLast.ico"
    Friend Const ICON_RESOURCE_MOVE_PREVIOUS = "Edit.MovePrevious.ico"
    Friend Const ICON_RESOURCE_MOVE_NEXT = "Edit.MoveNext.ico"

    ''' <summary>
    ''' Five Help. values. HELP_INDEX and HELP_SEARCH keep the Help word in the value, as in
    ''' Help.HelpIndex.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_HELP_CONTENTS = "Help.HelpContents.ico"
    Friend Const ICON_RESOURCE_HELP_INDEX = "Help.HelpIndex.ico"
    Friend Const ICON_RESOURCE_HELP_SEARCH = "Help.HelpSearch.ico"
    Friend Const ICON_RESOURCE_HELP_ABOUT_US = "Help.AboutUs.ico"
    Friend Const ICON_RESOURCE_HELP_GARROTIX_ON_WEB = "Help.GarroTixOnWeb.ico"

    ''' <summary>
    ''' Olap.CubeRun.ico is separate from Documents.Run.ico and Network.ServerRun.ico, so the three
    ''' run actions can differ visually.
    ''' </summary>
    Friend Const ICON_RESOURCE_RUN_QUERY = "Olap.CubeRun.ico"

    ''' <summary>
    ''' These two identifiers start with NETWORK_ICON_ instead of ICON_RESOURCE_, so a search on the
    ''' usual prefix misses them. The Network. values that follow use the usual identifier prefix.
    ''' </summary>
    Friend Const NETWORK_ICON_ROOT = "Network.Root.ico"
    Friend Const NETWORK_ICON_NET = "Network.Net.ico"
    Friend Const ICON_RESOURCE_NETWORK = "Network.Network.ico"
    Friend Const ICON_RESOURCE_SERVERS = "Network.Servers.ico"
    Friend Const ICON_RESOURCE_SERVER = "Network.Server.ico"
    Friend Const ICON_RESOURCE_SERVER_CONNECTED = "Network.ServerConnected.ico"
    Friend Const ICON_RESOURCE_SERVER_RUN = "Network.ServerRun.ico"
    Friend Const ICON_RESOURCE_SERVER_STOP = "Network.ServerStop.ico"
    Friend Const ICON_RESOURCE_SERVER_UNKNOWN = "Network.ServerUnknown.ico"
    ''' <summary>
    ''' ICON_RESOURCE_INTERNET_CONNECTION maps to Network.ServerInternet.ico, not to
    ''' General.Internet.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_INTERNET_CONNECTION = "Network.ServerInternet.ico"
    ''' <summary>
    ''' Several TABLE_ identifiers hold Olap. values; only TABLE_SETTINGS uses Table.. The
    ''' exceptions family has five distinct files: a base value plus All, High, Middle and Low.
    ''' </summary>
    Friend Const ICON_RESOURCE_TABLE_DISPLAY = "Olap.TableDisplay.ico"
    Friend Const ICON_RESOURCE_TABLE_EXCEPTIONS = "Olap.Exceptions.ico"
    Friend Const ICON_RESOURCE_EXTRACT = "Olap.Extract.ico"
    Friend Const ICON_RESOURCE_FILTER = "Olap.Filter.ico"
    Friend Const ICON_RESOURCE_TABLE_SETTINGS = "Table.Settings.ico"
    Friend Const ICON_RESOURCE_TABLE_EXCEPTIONS_ALL = "Olap.ExceptionsAll.ico"
    Friend Const ICON_RESOURCE_TABLE_EXCEPTIONS_HIGH = "Olap.ExceptionsHigh.ico"
    Friend Const ICON_RESOURCE_TABLE_EXCEPTIONS_MIDDLE = "Olap.ExceptionsMiddle.ico"
    Friend Const ICON_RESOURCE_TABLE_EXCEPTIONS_LOW = "Olap.ExceptionsLow.ico"
    ''' <summary>
    ''' Add-dimension and add/remove-objects values; GRAPH_DISPLAY and GRAPH_TYPE here also use
    ''' Olap., not Graphs..
    ''' </summary>
    Friend Const ICON_RESOURCE_ADD_CUBE_DIMENSION = "Olap.AddCubeDimension.ico"
    Friend Const ICON_RESOURCE_ADD_REMOVE_OBJECTS = "Olap.AddRemoveObjects.ico"
    Friend Const ICON_RESOURCE_GRAPH_DISPLAY = "Olap.GraphDisplay.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE = "Olap.GraphType.ico"

    ''' <summary>
    ''' Graph tool values use the Graphs. prefix. GRAPH_LEGENDS and GRAPH_GRID_LINES map to
    ''' Graphs.Legend.ico and Graphs.Gridlines.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_GRAPH_TOOLS = "Graphs.Tools.ico"
    Friend Const ICON_RESOURCE_GRAPH_LEGENDS = "Graphs.Legend.ico"
    Friend Const ICON_RESOURCE_GRAPH_GRID_LINES = "Graphs.Gridlines.ico"
    Friend Const ICON_RESOURCE_GRAPH_SETTINGS = "Graphs.Settings.ico"


    ''' <summary>
    ''' Eleven chart-type values. Each maps Graphs. plus the identifier's type words joined without
    ''' underscores; for example, HI_LO_OPEN_CLOSE becomes Graphs.HiLoOpenClose.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_GRAPH_TYPE_BAR = "Graphs.Bar.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_STACKED_BAR = "Graphs.StackedBar.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_PIE = "Graphs.Pie.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_AREA = "Graphs.Area.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_LINE = "Graphs.Line.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_BUBBLE = "Graphs.Bubble.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_CANDLE = "Graphs.Candle.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_HI_LO = "Graphs.HiLo.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_HI_LO_OPEN_CLOSE = "Graphs.HiLoOpenClose.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_POLAR = "Graphs.Polar.ico"
    Friend Const ICON_RESOURCE_GRAPH_TYPE_RADAR = "Graphs.Radar.ico"
    ''' <summary>
    ''' Nine drill identifiers map to only seven distinct values, because each CELL constant reuses
    ''' its MEMBER counterpart's string.
    ''' </summary>
    Friend Const ICON_RESOURCE_DRILL_DOWN_LEVEL = "Olap.DrillDownLevel.ico"
    Friend Const ICON_RESOURCE_DRILL_DOWN_MEMBER = "Olap.DrillDownMember.ico"
    Friend Const ICON_RESOURCE_DRILL_DOWN_SET = "Olap.DrillDownSet.ico"
    ''' <summary>
    ''' Same string as ICON_RESOURCE_DRILL_DOWN_MEMBER, so the two compare equal and name one file.
    ''' Giving cells their own image means changing this literal.
    ''' </summary>
    Friend Const ICON_RESOURCE_DRILL_DOWN_CELL = "Olap.DrillDownMember.ico"
    Friend Const ICON_RESOURCE_DRILL_UP_LEVEL = "Olap.DrillUpLevel.ico"
    Friend Const ICON_RESOURCE_DRILL_UP_MEMBER = "Olap.DrillUpMember.ico"
    Friend Const ICON_RESOURCE_DRILL_UP_SET = "Olap.DrillUpSet.ico"
    ''' <summary>
    ''' Same string as ICON_RESOURCE_DRILL_UP_MEMBER, for the same reason as the drill-down cell
    ''' value above.
    ''' </summary>
    Friend Const ICON_RESOURCE_DRILL_UP_CELL = "Olap.DrillUpMember.ico"
    Friend Const ICON_RESOURCE_DRILL_SET_MEMBER = "Olap.DrillSetMember.ico"

    ''' <summary>
    ''' Olap. object-type values for database, partition, cube and cube file, then seven dimension
    ''' kinds. ICON_RESOURCE_DIMENSION_SHARED maps to Olap.DimensionRegularShared.ico, with an extra
    ''' word the identifier lacks.
    ''' </summary>
    Friend Const ICON_RESOURCE_DATABASE = "Olap.Database.ico"
    Friend Const ICON_RESOURCE_PARTITION = "Olap.Partition.ico"
    Friend Const ICON_RESOURCE_CUBE = "Olap.Cube.ico"
    Friend Const ICON_RESOURCE_CUBE_FILE = "Olap.CubeFile.ico"
    Friend Const ICON_RESOURCE_DIMENSION_PARENT_CHILD = "Olap.DimensionParentChild.ico"
    Friend Const ICON_RESOURCE_DIMENSION_PRIVATE = "Olap.DimensionPrivate.ico"
    Friend Const ICON_RESOURCE_DIMENSION_SHARED = "Olap.DimensionRegularShared.ico"
    Friend Const ICON_RESOURCE_DIMENSION_STANDARD = "Olap.DimensionStandard.ico"
    Friend Const ICON_RESOURCE_DIMENSION_TIME = "Olap.DimensionTime.ico"
    Friend Const ICON_RESOURCE_DIMENSION_VIRTUAL = "Olap.DimensionVirtual.ico"
    Friend Const ICON_RESOURCE_DIMENSION_MEASURES = "Olap.DimensionMeasures.ico"
    ''' <summary>
    ''' ICON_RESOURCE_HIERARCHY and the level-all value come before the numbered levels. LevelAll
    ''' has no number and is separate from Level1.
    ''' </summary>
    Friend Const ICON_RESOURCE_HIERARCHY = "Olap.Hierarchy.ico"
    Friend Const ICON_RESOURCE_LEVEL_ALL = "Olap.LevelAll.ico"

    ''' <summary>
    ''' Sixteen numbered levels. The number in each identifier equals the number in its value:
    ''' ICON_RESOURCE_LEVEL_7 maps to Olap.Level7.ico. There is no constant for level 0 or for
    ''' depths above 16, so a depth outside 1 to 16 has no matching value in this class.
    ''' </summary>
    Friend Const ICON_RESOURCE_LEVEL_1 = "Olap.Level1.ico"
    Friend Const ICON_RESOURCE_LEVEL_2 = "Olap.Level2.ico"
    Friend Const ICON_RESOURCE_LEVEL_3 = "Olap.Level3.ico"
    Friend Const ICON_RESOURCE_LEVEL_4 = "Olap.Level4.ico"
    Friend Const ICON_RESOURCE_LEVEL_5 = "Olap.Level5.ico"
    Friend Const ICON_RESOURCE_LEVEL_6 = "Olap.Level6.ico"
    Friend Const ICON_RESOURCE_LEVEL_7 = "Olap.Level7.ico"
    Friend Const ICON_RESOURCE_LEVEL_8 = "Olap.Level8.ico"
    Friend Const ICON_RESOURCE_LEVEL_9 = "Olap.Level9.ico"
    Friend Const ICON_RESOURCE_LEVEL_10 = "Olap.Level10.ico"
    Friend Const ICON_RESOURCE_LEVEL_11 = "Olap.Level11.ico"
    Friend Const ICON_RESOURCE_LEVEL_12 = "Olap.Level12.ico"
    Friend Const ICON_RESOURCE_LEVEL_13 = "Olap.Level13.ico"
    Friend Const ICON_RESOURCE_LEVEL_14 = "Olap.Level14.ico"
    Friend Const ICON_RESOURCE_LEVEL_15 = "Olap.Level15.ico"
    Friend Const ICON_RESOURCE_LEVEL_16 = "Olap.Level16.ico"

    ''' <summary>
    ''' Member, measure, named-set, action and KPI values under Olap..
    ''' MEMBER_DEFINITIONS/MEMBER_DEFINITION and NAMED_SET_DEFINITIONS/NAMED_SET_DEFINITION are
    ''' plural/singular pairs of distinct files. Olap.KPI.ico differs from the KPI.ico value at the
    ''' end.
    ''' </summary>
    Friend Const ICON_RESOURCE_MEMBER = "Olap.Member.ico"
    Friend Const ICON_RESOURCE_MEMBER_CALCULATED = "Olap.MemberCalculated.ico"
    Friend Const ICON_RESOURCE_MEMBER_CACHE = "Olap.MemberCache.ico"
    Friend Const ICON_RESOURCE_MEMBER_DEFINITIONS = "Olap.MemberDefinitions.ico"
    Friend Const ICON_RESOURCE_MEMBER_DEFINITION = "Olap.MemberDefinition.ico"
    Friend Const ICON_RESOURCE_MEMBER_FUNCTION = "Olap.MemberFunction.ico"
    Friend Const ICON_RESOURCE_MEMBER_SESSION = "Olap.MemberSession.ico"
    Friend Const ICON_RESOURCE_MEASURE_GROUP = "Olap.MeasureGroup.ico"
    Friend Const ICON_RESOURCE_MEASURE = "Olap.Measure.ico"
    Friend Const ICON_RESOURCE_MEASURE_CALCULATED = "Olap.MeasureCalculated.ico"
    Friend Const ICON_RESOURCE_MEASURE_SESSION = "Olap.MeasureSession.ico"
    Friend Const ICON_RESOURCE_NAMED_SET = "Olap.NamedSet.ico"
    Friend Const ICON_RESOURCE_NAMED_SET_DEFINITIONS = "Olap.NamedSetDefinitions.ico"
    Friend Const ICON_RESOURCE_NAMED_SET_DEFINITION = "Olap.NamedSetDefinition.ico"
    Friend Const ICON_RESOURCE_ACTION = "Olap.Action.ico"
    Friend Const ICON_RESOURCE_KPI = "Olap.KPI.ico"

    ''' <summary>
    ''' The identifier says MINING_MODEL, but the value is Olap.DataMining.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_MINING_MODEL = "Olap.DataMining.ico"

    ''' <summary>
    ''' Olap.SetFunction.ico is a separate file from CubeSetFunctionArea.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_SET_FUNCTION = "Olap.SetFunction.ico"
    Friend Const ICON_RESOURCE_PERSPECTIVE = "Olap.Perspective.ico"
    ''' <summary>
    ''' The identifier suffixes A, AA and AAA match the Report. values' last segment exactly.
    ''' </summary>
    Friend Const ICON_RESOURCE_A = "Report.A.ico"
    Friend Const ICON_RESOURCE_AA = "Report.AA.ico"
    Friend Const ICON_RESOURCE_AAA = "Report.AAA.ico"
    ''' <summary>
    ''' These three hierarchy kinds hold values whose middle word is spelled as shown, not as in
    ''' ICON_RESOURCE_HIERARCHY's value. A text search for that value's word therefore will not find
    ''' these three.
    ''' </summary>
    Friend Const ICON_RESOURCE_HIERARCHY_REGULAR = "Olap.HeirarchyRegular.ico"
    Friend Const ICON_RESOURCE_HIERARCHY_PARENT = "Olap.HeirarchyParent.ico"
    Friend Const ICON_RESOURCE_HIERARCHY_ATTRIBUTE = "Olap.HeirarchyAttribute.ico"
    ''' <summary>
    ''' Eleven Table. calculation values. Identifiers such as TABLE_PERCENTINSERIES and TABLE_MAXMIN
    ''' drop word breaks, and their values keep the same words: Table.PercentInSeries.ico and
    ''' Table.MaxMin.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_TABLE_AVERAGE = "Table.Average.ico"
    Friend Const ICON_RESOURCE_TABLE_DIFFERENCE = "Table.Difference.ico"
    Friend Const ICON_RESOURCE_TABLE_FULL = "Table.Full.ico"
    Friend Const ICON_RESOURCE_TABLE_MAXMIN = "Table.MaxMin.ico"
    Friend Const ICON_RESOURCE_TABLE_NORMAL = "Table.Normal.ico"
    Friend Const ICON_RESOURCE_TABLE_PARTIAL = "Table.Partial.ico"
    Friend Const ICON_RESOURCE_TABLE_PERCENTINSERIES = "Table.PercentInSeries.ico"
    Friend Const ICON_RESOURCE_TABLE_PERCENTINSET = "Table.PercentInSet.ico"
    Friend Const ICON_RESOURCE_TABLE_RANK = "Table.Rank.ico"
    Friend Const ICON_RESOURCE_TABLE_SIMPLE = "Table.Simple.ico"
    Friend Const ICON_RESOURCE_TABLE_SUMS = "Table.Sums.ico"

    ''' <summary>
    ''' The add and remove filter values use Table., unlike Olap.Filter.ico and
    ''' Documents.Filter.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_TABLE_ADD_FILTER = "Table.AddFilter.ico"
    Friend Const ICON_RESOURCE_TABLE_REMOVE_FILTER = "Table.RemoveFilter.ico"

    ''' <summary>
    ''' TABLE_ISOLATE maps to Olap.Isolate.ico. The PP and PTD values keep underscores inside the
    ''' value itself: for example, PP_PTD_MEMBER maps to Olap.PP_PTD_Member.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_TABLE_ISOLATE = "Olap.Isolate.ico"
    Friend Const ICON_RESOURCE_PP_MEMBER = "Olap.PP_Member.ico"
    Friend Const ICON_RESOURCE_PP_PTD_MEMBER = "Olap.PP_PTD_Member.ico"
    Friend Const ICON_RESOURCE_PP_RANGE = "Olap.PP_Range.ico"
    Friend Const ICON_RESOURCE_PTD_MEMBER = "Olap.PTD_Member.ico"

    ''' <summary>
    ''' Four unprefixed group and panel actions, separate from the MultiDocument.Group and
    ''' MultiDocument.Panel values.
    ''' </summary>
    Friend Const ICON_RESOURCE_ADD_GROUP = "AddGroup.ico"
    Friend Const ICON_RESOURCE_ADD_PANEL = "AddPanel.ico"
    Friend Const ICON_RESOURCE_REMOVE_GROUP = "RemoveGroup.ico"
    Friend Const ICON_RESOURCE_REMOVE_PANEL = "RemovePanel.ico"

    ''' <summary>
    ''' A lone Documents. value, kept apart from the other Documents. entries above.
    ''' </summary>
    Friend Const ICON_RESOURCE_DOCUMENTS_QUERY_LAYOUT = "Documents.QueryLayout.ico"

    ''' <summary>
    ''' Four unprefixed New...Item values, each built from the identifier's middle word plus Item.
    ''' </summary>
    Friend Const ICON_RESOURCE_NEW_DESIGNER_ITEM = "NewDesignerItem.ico"
    Friend Const ICON_RESOURCE_NEW_EDITOR_ITEM = "NewEditorItem.ico"
    Friend Const ICON_RESOURCE_NEW_DOCUMENT_ITEM = "NewDocumentItem.ico"
    Friend Const ICON_RESOURCE_NEW_LAYOUT_ITEM = "NewLayoutItem.ico"

    ''' <summary>
    ''' The identifier is plural, but the value is Existing.Object.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_EXISTING_OBJECTS = "Existing.Object.ico"

    ''' <summary>
    ''' Seven unprefixed generator values. Identifiers and values share only the DD, SR and DB
    ''' tokens; for example, GENERATOR_DD_SR_GENRATOR maps to AddDocumentToSRGenerator.ico, and
    ''' GENERATOR_DB maps to DBGenerator.ico.
    ''' </summary>
    Friend Const ICON_RESOURCE_GENERATOR_DD_DD_GENRATOR = "AddDocumentToDDGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_DD_SR_GENRATOR = "AddDocumentToSRGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_DD_GENRATOR = "AddToDDGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_SR_GENRATOR = "AddToSRGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_DB = "DBGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_DD = "DDGenerator.ico"
    Friend Const ICON_RESOURCE_GENERATOR_SR = "SRGenerator.ico"

    ''' <summary>
    ''' The last constant without an As clause; everything after it is typed As String.
    ''' </summary>
    Friend Const ICON_RESOURCE_TABLE_SUB_TOTALS = "Table.SubTotals.ico"

    ''' <summary>
    ''' The 16-size base KPI value is plain KPI.ico with no size digits. The 32-size value appends
    ''' 32 and also lacks the KPI. prefix the status and trend values use.
    ''' </summary>
    Friend Const ICON_FILENAME_KPI_16 As String = "KPI.ico"
    Friend Const ICON_FILENAME_KPI_32 As String = "KPI32.ico"
    ''' <summary>
    ''' Twenty-seven status values at size 32: nine families times Up, Down and Flat. Each value is
    ''' KPI.Status plus a family word, a direction and 32.ico; for example, GAUGE_DOWN_32 maps to
    ''' KPI.StatusGaugeDown32.ico. Family words differ between identifier and value: SHAPES becomes
    ''' Shape, ROAD_SIGNS becomes RoadSign, FACES becomes Face, and REVERSED_GAUGE becomes
    ''' ReverseGauge. A value therefore cannot be rebuilt by joining the identifier's words.
    ''' </summary>
    Friend Const ICON_FILENAME_STATUS_SHAPES_UP_32 As String = "KPI.StatusShapeUp32.ico"
    Friend Const ICON_FILENAME_STATUS_SHAPES_DOWN_32 As String = "KPI.StatusShapeDown32.ico"
    Friend Const ICON_FILENAME_STATUS_SHAPES_FLAT_32 As String = "KPI.StatusShapeFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_UP_32 As String = "KPI.StatusTrafficLightUp32.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_DOWN_32 As String = "KPI.StatusTrafficLightDown32.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_FLAT_32 As String = "KPI.StatusTrafficLightFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_UP_32 As String = "KPI.StatusRoadSignUp32.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_DOWN_32 As String = "KPI.StatusRoadSignDown32.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_FLAT_32 As String = "KPI.StatusRoadSignFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_UP_32 As String = "KPI.StatusGaugeUp32.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_DOWN_32 As String = "KPI.StatusGaugeDown32.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_FLAT_32 As String = "KPI.StatusGaugeFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_UP_32 As String = "KPI.StatusReverseGaugeUp32.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_DOWN_32 As String = "KPI.StatusReverseGaugeDown32.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_FLAT_32 As String = "KPI.StatusReverseGaugeFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_UP_32 As String = "KPI.StatusThermometerUp32.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_DOWN_32 As String = "KPI.StatusThermometerDown32.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_FLAT_32 As String = "KPI.StatusThermometerFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_UP_32 As String = "KPI.StatusCilinderUp32.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_DOWN_32 As String = "KPI.StatusCilinderDown32.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_FLAT_32 As String = "KPI.StatusCilinderFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_UP_32 As String = "KPI.StatusFaceUp32.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_DOWN_32 As String = "KPI.StatusFaceDown32.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_FLAT_32 As String = "KPI.StatusFaceFlat32.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_UP_32 As String = "KPI.StatusVarianceArrowUp32.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_DOWN_32 As String = "KPI.StatusVarianceArrowDown32.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_FLAT_32 As String = "KPI.StatusVarianceArrowFlat32.ico"
    ''' <summary>
    ''' The same twenty-seven status values at size 16, in the same family and direction order as
    ''' the 32 block. The nth constants of the two blocks differ only in 16 versus 32;
    ''' THERMOMETER_UP_16 maps to KPI.StatusThermometerUp16.ico.
    ''' </summary>
    Friend Const ICON_FILENAME_STATUS_SHAPES_UP_16 As String = "KPI.StatusShapeUp16.ico"
    Friend Const ICON_FILENAME_STATUS_SHAPES_DOWN_16 As String = "KPI.StatusShapeDown16.ico"
    Friend Const ICON_FILENAME_STATUS_SHAPES_FLAT_16 As String = "KPI.StatusShapeFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_UP_16 As String = "KPI.StatusTrafficLightUp16.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_DOWN_16 As String = "KPI.StatusTrafficLightDown16.ico"
    Friend Const ICON_FILENAME_STATUS_TRAFFIC_LIGHT_FLAT_16 As String = "KPI.StatusTrafficLightFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_UP_16 As String = "KPI.StatusRoadSignUp16.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_DOWN_16 As String = "KPI.StatusRoadSignDown16.ico"
    Friend Const ICON_FILENAME_STATUS_ROAD_SIGNS_FLAT_16 As String = "KPI.StatusRoadSignFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_UP_16 As String = "KPI.StatusGaugeUp16.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_DOWN_16 As String = "KPI.StatusGaugeDown16.ico"
    Friend Const ICON_FILENAME_STATUS_GAUGE_FLAT_16 As String = "KPI.StatusGaugeFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_UP_16 As String = "KPI.StatusReverseGaugeUp16.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_DOWN_16 As String = "KPI.StatusReverseGaugeDown16.ico"
    Friend Const ICON_FILENAME_STATUS_REVERSED_GAUGE_FLAT_16 As String = "KPI.StatusReverseGaugeFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_UP_16 As String = "KPI.StatusThermometerUp16.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_DOWN_16 As String = "KPI.StatusThermometerDown16.ico"
    Friend Const ICON_FILENAME_STATUS_THERMOMETER_FLAT_16 As String = "KPI.StatusThermometerFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_UP_16 As String = "KPI.StatusCilinderUp16.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_DOWN_16 As String = "KPI.StatusCilinderDown16.ico"
    Friend Const ICON_FILENAME_STATUS_CYLINDER_FLAT_16 As String = "KPI.StatusCilinderFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_UP_16 As String = "KPI.StatusFaceUp16.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_DOWN_16 As String = "KPI.StatusFaceDown16.ico"
    Friend Const ICON_FILENAME_STATUS_FACES_FLAT_16 As String = "KPI.StatusFaceFlat16.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_UP_16 As String = "KPI.StatusVarianceArrowUp16.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_DOWN_16 As String = "KPI.StatusVarianceArrowDown16.ico"
    Friend Const ICON_FILENAME_STATUS_VARIANCE_ARROW_FLAT_16 As String = "KPI.StatusVarianceArrowFlat16.ico"
    ''' <summary>
    ''' Twelve trend values at size 32: four families times three directions. The reversed-status Up
    ''' identifiers contain a double underscore before UP, and references must use it as written.
    ''' Their values have no such gap: KPI.TrendReversedStatusArrowUp32.ico.
    ''' </summary>
    Friend Const ICON_FILENAME_TREND_STANDARD_UP_32 As String = "KPI.TrendStandardArrowUp32.ico"
    Friend Const ICON_FILENAME_TREND_STANDARD_DOWN_32 As String = "KPI.TrendStandardArrowDown32.ico"
    Friend Const ICON_FILENAME_TREND_STANDARD_FLAT_32 As String = "KPI.TrendStandardArrowFlat32.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_UP_32 As String = "KPI.TrendStatusArrowUp32.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_DOWN_32 As String = "KPI.TrendStatusArrowDown32.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_FLAT_32 As String = "KPI.TrendStatusArrowFlat32.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW__UP_32 As String = "KPI.TrendReversedStatusArrowUp32.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW_DOWN_32 As String = "KPI.TrendReversedStatusArrowDown32.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW_FLAT_32 As String = "KPI.TrendReversedStatusArrowFlat32.ico"
    Friend Const ICON_FILENAME_TREND_FACES_UP_32 As String = "KPI.TrendFaceUp32.ico"
    Friend Const ICON_FILENAME_TREND_FACES_DOWN_32 As String = "KPI.TrendFaceDown32.ico"
    Friend Const ICON_FILENAME_TREND_FACES_FLAT_32 As String = "KPI.TrendFaceFlat32.ico"
    ''' <summary>
    ''' The 16-size mirror of the trend block, in the same order. Counting the two base values, the
    ''' KPI section holds 2 + 27 + 27 + 12 + 12 = 80 constants.
    ''' </summary>
    Friend Const ICON_FILENAME_TREND_STANDARD_UP_16 As String = "KPI.TrendStandardArrowUp16.ico"
    Friend Const ICON_FILENAME_TREND_STANDARD_DOWN_16 As String = "KPI.TrendStandardArrowDown16.ico"
    Friend Const ICON_FILENAME_TREND_STANDARD_FLAT_16 As String = "KPI.TrendStandardArrowFlat16.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_UP_16 As String = "KPI.TrendStatusArrowUp16.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_DOWN_16 As String = "KPI.TrendStatusArrowDown16.ico"
    Friend Const ICON_FILENAME_TREND_STATUS_ARROW_FLAT_16 As String = "KPI.TrendStatusArrowFlat16.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW__UP_16 As String = "KPI.TrendReversedStatusArrowUp16.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW_DOWN_16 As String = "KPI.TrendReversedStatusArrowDown16.ico"
    Friend Const ICON_FILENAME_TREND_REVERSED_STATUS_ARROW_FLAT_16 As String = "KPI.TrendReversedStatusArrowFlat16.ico"
    Friend Const ICON_FILENAME_TREND_FACES_UP_16 As String = "KPI.TrendFaceUp16.ico"
    Friend Const ICON_FILENAME_TREND_FACES_DOWN_16 As String = "KPI.TrendFaceDown16.ico"
    Friend Const ICON_FILENAME_TREND_FACES_FLAT_16 As String = "KPI.TrendFaceFlat16.ico"

#End Region

End Class

End Namespace
