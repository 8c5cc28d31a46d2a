' Holds one static report panel's state as references to XmlElement nodes of its definition: the
' connection target (server, data source, database, cube), the MDX command in a CDATA section, row
' and column counts, the row, column, filter, data, measure and KPI axes, and many table, summary
' and graph style nodes. The class is partial and declares the table style, display mode, panel
' style and graph style interfaces. A panel is built either bare, with only its owning group and
' default values set, or from an XML root. In the second case the bare constructor runs first,
' then the root is stored, then InitialiseDocument is called.
#Region " Imports "

Imports System.Xml
Imports System.Data.SqlClient
Imports GarroTix.Common.Licensing
Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Configuration
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser

#End Region

#Region " Definitions "

Partial Public Class QueryStaticReportPanel : Inherits BaseObject
    Implements IQueryTableStyle
    Implements IQueryDisplayMode
    Implements IQueryStaticReportPanelStyle
    Implements IQueryGraphStyle

#Region " Member Variables "

    ''' <summary>
    ''' The caption and the unique name name the same level: the unique name is the bracketed MDX
    ''' form [Measures].[MeasuresLevel], whose last segment equals the caption.
    ''' </summary>
    Private Const TOKEN_MEASURES_LEVEL_CAPTION As String = "MeasuresLevel"
    Private Const TOKEN_MEASURES_LEVEL_UNIQUE_NAME As String = "[Measures].[MeasuresLevel]"
    Private Const ELEMENT_KPI_AXIS As String = "KPIAxis"

    ''' <summary>
    ''' Owning group, received by every constructor and stored as the panel's link back to its
    ''' group.
    ''' </summary>
    Private mvarQueryStaticReportGroup As QueryStaticReportGroup
    Private mvarItemPanelType As XmlElement

    ''' <summary>
    ''' Plain string values for the connection target and MDX text; unlike the fields that follow,
    ''' these are not XML nodes.
    ''' </summary>
    Private mvarServerName As String
    Private mvarDatabaseName As String
    Private mvarCubeName As String
    Private mvarMdxCommand As String

    Private mvarItemServer As XmlElement
    Private mvarItemDataSourceInfo As XmlElement
    Private mvarItemDatabase As XmlElement
    Private mvarItemCube As XmlElement
    Private mvarItemMdxCommand As XmlElement
    ''' <summary>
    ''' Keeping MDX in a CDATA section means brackets, ampersands and angle brackets in the query
    ''' need no XML escaping.
    ''' </summary>
    Private mvarItemMdxCommandCData As XmlCDataSection
    Private mvarItemComments As XmlElement

    ''' <summary>
    ''' Fixed counts and total counts for rows and columns are kept as four separate nodes, so each
    ''' can be read or written on its own.
    ''' </summary>
    Private mvarItemFixedRowCount As XmlElement
    Private mvarItemFixedColumnCount As XmlElement
    Private mvarItemRowCount As XmlElement
    Private mvarItemColumnCount As XmlElement

    Private mvarItemMeasureAxisPosition As XmlElement
    Private mvarItemMeasureNotSpecified As XmlElement
    Private mvarItemMeasures As XmlElement

    Private mvarItemRowAxis As XmlElement

    Private mvarItemColumnAxis As XmlElement

    Private mvarItemFilterAxis As XmlElement

    Private mvarItemDataAxis As XmlElement

    Private mvarItemMeasureAxis As XmlElement
    Private mvarItemKPIAxis As XmlElement
    Private mvarItemTableDisplayMode As XmlElement
    Private mvarItemTableResultsDisplay As XmlElement
    Private mvarItemQueryTableRowHeaderStyle As XmlElement
    Private mvarItemQueryTableColumnHeaderStyle As XmlElement

    Private mvarItemQueryTableExtraRowHeaderStyle As XmlElement
    Private mvarItemQueryTableExtraColumnHeaderStyle As XmlElement

    Private mvarItemQueryTableDataStyle As XmlElement
    Private mvarItemQueryTableEmptyAreaStyle As XmlElement
    Private mvarItemQuerySumsRightStyle As XmlElement
    Private mvarItemQuerySumsBottomStyle As XmlElement
    Private mvarItemQuerySumsRightBottomStyle As XmlElement

    Private mvarItemQueryPercentInSetRightStyle As XmlElement
    Private mvarItemQueryPercentInSetBottomStyle As XmlElement
    Private mvarItemQueryPercentInSetRightBottomStyle As XmlElement

    Private mvarItemQueryPercentInSeriesRightStyle As XmlElement
    Private mvarItemQueryPercentInSeriesBottomStyle As XmlElement
    Private mvarItemQueryPercentInSeriesRightBottomStyle As XmlElement

    Private mvarItemQueryMaxStyle As XmlElement
    Private mvarItemQueryMinStyle As XmlElement

    Private mvarItemQueryAverageRightStyle As XmlElement
    Private mvarItemQueryAverageBottomStyle As XmlElement
    Private mvarItemQueryAverageRightBottomStyle As XmlElement

    Private mvarItemQueryRankRightStyle As XmlElement
    Private mvarItemQueryRankBottomStyle As XmlElement
    Private mvarItemQueryRankRightBottomStyle As XmlElement

    Private mvarItemQueryDifferenceRightStyle As XmlElement
    Private mvarItemQueryDifferenceBottomStyle As XmlElement
    Private mvarItemQueryDifferenceRightBottomStyle As XmlElement

    Private mvarItemQueryExceptionsStyle As XmlElement
    Private mvarItemQuerySubtotalStyle As XmlElement

    Private mvarItemQueryTableRowHeaderLength As XmlElement
    Private mvarItemQueryTableColumnHeaderLength As XmlElement

    Private mvarItemGraphType As XmlElement
    Private mvarAxisXReversed As XmlElement
    Private mvarAxisXVisible As XmlElement
    Private mvarAxisYReversed As XmlElement
    Private mvarAxisYVisible As XmlElement
    Private mvarClusterOverlap As XmlElement
    Private mvarClusterWidth As XmlElement
    Private mvarDrawGradient As XmlElement
    Private mvarDrawHatched As XmlElement
    Private mvarGridLinesAxisX As XmlElement
    Private mvarGridLinesAxisY As XmlElement
    Private mvarOffset As XmlElement
    Private mvarShow3D As XmlElement
    Private mvarShow3DDepth As XmlElement
    Private mvarShow3DElevation As XmlElement
    Private mvarShow3DRotation As XmlElement
    Private mvarShow3DShading As XmlElement
    Private mvarShowInverted As XmlElement
    Private mvarShowLabels As XmlElement
    Private mvarShowLegend As XmlElement
    Private mvarShowOutline As XmlElement
    Private mvarShowStacked As XmlElement

    Private mvarLastMeasure As XmlElement


    Private mvarSchemaName As XmlElement

    Private mvarItemShow2DGraph As XmlElement

    Private mvarShowLabelsX As XmlElement
    Private mvarShowLabelsY As XmlElement

    Private mvarItemCPGraph2DSetting As XmlElement

    ''' <summary>
    ''' Untyped Array, so its rank and element type are not fixed by this declaration.
    ''' </summary>
    Private mvarDataArray As Array
    ''' <summary>
    ''' Created in the constructor, so it is never Nothing once a panel exists.
    ''' </summary>
    Private mvarQueryExceptions As QueryExceptions

    ''' <summary>
    ''' Set to 0 by the bare constructor, which every construction path runs.
    ''' </summary>
    Private mvarLag As Integer

    ''' <summary>
    ''' Protected rather than private, so derived classes can reach the table and graph style-type
    ''' nodes directly.
    ''' </summary>
    Protected mvarItemQueryStyleType_Table As XmlElement
    Protected mvarItemQueryStyleType_Graph As XmlElement

    'True if the Standard view is available
    Private mvarIsFullViewAvailable As Boolean

#End Region

#Region " Member Panel Variables "
#End Region

#Region " Extended Configuration "
    ''' <summary>
    ''' Stays Nothing until the property setter assigns it; no constructor sets it.
    ''' </summary>
    Private mvarItemExtendedConfiguration As XmlElement
#End Region

#Region " Public Properties "

    'Extended Configuration
    Public Property ExtendedConfigurationElement() As System.Xml.XmlElement
        Get

            ' Returns the stored element as is, with no lookup or copy, so callers see later
            ' changes made through the same reference.
            Return mvarItemExtendedConfiguration

        End Get
        Set(ByVal Value As System.Xml.XmlElement)

            mvarItemExtendedConfiguration = Value

        End Set
    End Property
#End Region

#Region " Member Graph Variables "

#End Region

#Region " Graph KPI "
    ''' <summary>
    ''' Defaults to True before any constructor body runs.
    ''' </summary>
    Protected mvarSaveCPGraph2DSetting As Boolean = True
    Private mvarKPIS As QueryStaticReportKPIs
#End Region

#Region " Measure "
    Protected mvarItemQueryMembersStyle As XmlElement
#End Region

#Region " Class Methods "

    ''' <summary>
    ''' Bare construction: sets the object type, stores the group and creates the default
    ''' collections, without reading any XML.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticReportGroup As QueryStaticReportGroup)
        'Use the functionality from the base class

        'Define the Object Type
        Me.mvarObjectType = ObjectTypeEnum.QueryStaticReportPanel

        'Store a reference to the View Engine
        Me.mvarQueryStaticReportGroup = MyQueryStaticReportGroup

        ' Creating these here means both constructors leave them non-Nothing before any XML is
        ' read.
        Me.mvarQueryExceptions = New QueryExceptions
        Me.mvarQueryMeasureStyles = New QueryMeasureStyles
        Me.mvarLag = 0

        'Full view (true = standard view)
        Me.mvarIsFullViewAvailable = True

    End Sub

    ''' <summary>
    ''' Builds a panel from an existing XML root by chaining to the bare constructor, so the
    ''' defaults are in place before the document is read.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticReportGroup As QueryStaticReportGroup, _
    ByVal MyItemRoot As System.Xml.XmlElement)

        'Define the Object Type & create the object
        Me.New(MyQueryStaticReportGroup)

        ' The root is assigned before InitialiseDocument runs, so that call sees the supplied
        ' element rather than an unset field.
        Me.mvarItemRoot = MyItemRoot
        Me.InitialiseDocument()

    End Sub
#End Region


End Class

#End Region
