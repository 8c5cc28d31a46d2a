' Holds the per-user state of a client: the current machine, user, domain and account names, the
' root folder and the four working folders under it, the collections of projects, dashboards,
' static reports, dynamic documents, table styles and graph settings, and the registered
' configuration documents behind them. All three constructors follow the same order. They resolve
' the identity names, derive the root and working folders, create the collections and the server
' client, set up the working directories, and then read the six registered configurations. The
' remaining members are plain read-write options for value formatting, external applications and
' auto-size thresholds, plus a lookup of the default graph colour schema.
Option Explicit On
Option Strict On

#Region " Imports "

Imports GarroTix.Common.Network
Imports System.Runtime.InteropServices

Imports GarroTix.Common.Licensing.License
Imports GarroTix.Orion.Core

Imports GarroTix.Microsoft.AnalysisServices.Server
Imports Garrotix.Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.CubePlayer.Definitions

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Imports System.Data.oledb
Imports System
Imports System.xml


Imports GarroTix.UI.Converters

Imports XmlConversionNST



Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.EditionVersionClient

#End Region

#Region " Licensing Options "

#End Region

Partial Public Class Client

#Region " Client Constants "

    ''' <summary>
    ''' One configuration file name for each registered group below: projects, dashboards, dynamic
    ''' documents, static reports, table styles and graph settings. These are bare names with no
    ''' folder, so the folder they are joined with is decided where they are used.
    ''' </summary>
    Private Const REGISTERED_PROJECTS_CONFIGURATION_FILENAME As String = "RegisteredProjects.spm-cfg"
    Private Const REGISTERED_DASHBOARDS_CONFIGURATION_FILENAME As String = "RegisteredDashBoards.spm-cfg"
    Private Const REGISTERED_DYNAMIC_DOCUMENTS_CONFIGURATION_FILENAME As String = "RegisteredDynamicDocuments.spm-cfg"
    Private Const REGISTERED_STATIC_REPORTS_CONFIGURATION_FILENAME As String = "RegisteredStaticReports.spm-cfg"
    Private Const REGISTERED_TABLE_STYLES_CONFIGURATION_FILENAME As String = "RegisteredTableStyles.spm-cfg"
    Private Const REGISTERED_GRAPH_SETTINGS_CONFIGURATION_FILENAME As String = "RegisteredGraphSetings.spm-cfg"


    Private mvarMachineName As String

    Private mvarUserName As String

    Private mvarAccountName As String

    Private mvarDomainName As String

#End Region

#Region " Registered Projects Variables "

    ''' <summary>
    ''' Each registered group holds four fields: a configuration file name, an XML document and two
    ''' nodes of that document. Of these, the constructors assign only the projects file name, and
    ''' they set it to an empty string. All the other file names, documents and nodes are not
    ''' assigned here and start as Nothing.
    ''' </summary>
    Private mvarRegisteredProjectsFileName As String

    Private mvarRegisteredProjectsDocument As CubePlayerXmlDocument

    Private mvarRegisteredProjectsUserNode As XmlNode

    Private mvarRegisteredProjectsNode As XmlNode

#End Region

#Region " Registered QueryDashBoards Variables "

    Private mvarRegisteredDashBoardsFileName As String

    Private mvarRegisteredDashBoardsDocument As CubePlayerXmlDocument

    Private mvarRegisteredDashBoardsUserNode As XmlNode

    Private mvarRegisteredDashBoardsNode As XmlNode

#End Region

#Region " Registered StaticReports Variables "

    Private mvarRegisteredStaticReportsFileName As String

    Private mvarRegisteredStaticReportsDocument As CubePlayerXmlDocument

    Private mvarRegisteredStaticReportsUserNode As XmlNode

    Private mvarRegisteredStaticReportsNode As XmlNode

#End Region

#Region " Registered DynamicDocuments Variables "

    Private mvarRegisteredDynamicDocumentsFileName As String

    Private mvarRegisteredDynamicDocumentsDocument As CubePlayerXmlDocument

    Private mvarRegisteredDynamicDocumentsUserNode As XmlNode

    Private mvarRegisteredDynamicDocumentsNode As XmlNode

#End Region

#Region " Registered Table Styles Variables "

    Private mvarRegisteredTableStylesFileName As String

    Private mvarRegisteredTableStylesDocument As CubePlayerXmlDocument

    Private mvarRegisteredTableStylesUserNode As XmlNode

    Private mvarRegisteredTableStylesNode As XmlNode

#End Region

#Region " Registered Graph Settings Variables "

    Private mvarRegisteredGraphSettingsFileName As String

    Private mvarRegisteredGraphSettingsDocument As CubePlayerXmlDocument

    Private mvarRegisteredGraphSettingsUserNode As XmlNode

    Private mvarRegisteredGraphSettingsNode As XmlNode

#End Region

#Region " Declaration Server mvarInteropAdomdServerClient "

    ''' <summary>
    ''' The current user's Documents folder, read by every constructor. It is the base of the
    ''' fallback root when no usable root folder is given.
    ''' </summary>
    Private mvarPersonalFolder As String

    ''' <summary>
    ''' Base of the four working directories, each built by appending a backslash and a fixed
    ''' subfolder name.
    ''' </summary>
    Private mvarRootFolder As String

    ''' <summary>
    ''' Qualified with Global because inside this class the bare name Client means this class
    ''' itself; the full path picks the Server type instead. Each constructor creates a fresh
    ''' instance before any configuration is read.
    ''' </summary>
    Private mvarInteropAdomdServerClient As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client

#End Region


#Region " Properties Variables "

    ''' <summary>
    ''' Projects, QueryDashBoards, StaticReports and QueryDynamicDocuments are constructed with this
    ''' client as their argument. The table styles, colour schemas and 2D settings are created
    ''' without one.
    ''' </summary>
    Private mvarProjects As Projects

#End Region

#Region " Los Properties "

    Private mvarQueryDashBoards As QueryDashBoards

#End Region

#Region " Properties Static Reports "

    Private mvarStaticReports As StaticReports

#End Region

#Region " Dynamic Documents Properties "

    Private mvarDynamicDocuments As QueryDynamicDocuments

#End Region


#Region " Table Styles Properties "

    Private mvarTableStyles As QueryTableSettings

#End Region

#Region " Graph Color Schemas "

    Private mvarQueryGraphColorSchemas As QueryGraphColorSchemas

#End Region

#Region " CPGraph2D Settings  "

    Private mvarCPGraph2DSettings As CPGraph2DSettings

#End Region


#Region " Working Directories "

    ''' <summary>
    ''' Derived from the root folder in each constructor, before InitailiseWorkingDirectories runs.
    ''' </summary>
    Private mvarWorkspaceDirectory As String

    Private mvarDashBoardDirectory As String

    Private mvarDynamicDocumentDirectory As String

    Private mvarStaticReportDirectory As String


#End Region

#Region "  Temp Dynamic Project "

    ''' <summary>
    ''' None of the constructors assign this or the Temp collections below, so they start as Nothing
    ''' and code that reads them must allow for that.
    ''' </summary>
    Private mvarDynamicProject As Project

#End Region

#Region " Temp Properties Variables "

    Private mvarTempProjects As Projects

#End Region

#Region " Temp QueryDashBoards Variables "

    Private mvarTempQueryDashBoards As QueryDashBoards

#End Region

#Region " Temp Static Reports Variables "

    Private mvarTempStaticReports As StaticReports

#End Region

#Region " Temp Dynamic Documents Properties "


    Private mvarTempDynamicDocuments As QueryDynamicDocuments

#End Region

#Region " CubePlayer Exceptions BlankLine Options "
    '++CPBL
    Private IsCubePlayerUseNonFormatedValue As Boolean = False 'CPBLA
    '--SC1260ETXBM March 15, 2010 PB.lh.160
    Private IsCubePlayerStringForcedLineBreak As String = "  "
    '--SC1260ETXEC
    Private IsCubePlayerHeirarchyShortNameValue As Boolean = False 'CPBLB
    Private IsCubePlayerUseDoubleBlanksValue As Boolean = False 'CPBLC

    ''' <summary>
    ''' These two flags and the three SX strings below start as False and as empty strings. Nothing
    ''' in the constructors changes them; they change only through their matching properties.
    ''' </summary>
    Private IsCubePlayerUseX5 As Boolean = False
    Private IsCubePlayerUseX6 As Boolean = False

    ''' <summary>
    ''' All five strings start as empty strings rather than Nothing and are replaced only through
    ''' their matching properties.
    ''' </summary>
    Private sOpenWithApplication As String = ""
    Private sOpenExcelWithApplication As String = ""

    Private sCPupdateLocation As String = ""
    Private sUserSelectedLicenseMod As String = ""
    Private sHelpFilePath As String = ""

    Private sIsCubePlayerSX5 As String = "" 'SCxxxSX52ME9U oct 26, 2011
    Private sIsCubePlayerSX6 As String = "" 'SCxxxSX52ME9U oct 26, 2011
    Private sIsCubePlayerSX7 As String = "" 'SCxxxSX52ME9U oct 26, 2011

    ''' <summary>
    ''' Defaults of 1000 rows and 150 columns. The properties that expose them store any integer,
    ''' including zero or negatives, without a range check.
    ''' </summary>
    Private iAutoSizeRowTreshold As Integer = 1000 ' SC1614SX53ME3D NOV 12, 2012
    Private iAutoSizeColTreshold As Integer = 150 ' SC1614SX53ME3D NOV 12, 2012


    ''' <summary>
    ''' The ProductLevelEnum constructor passes its edition to EditionClientSet. The other two
    ''' constructors never touch the edition, and EditionVersion and CPEditionShort stay empty
    ''' strings here.
    ''' </summary>
    Private EditionClient As ProductLevelEnum
    Private EditionVersion As String = ""
    Private CPEditionShort As String = ""


    Private myXMLApp As String
    ''' <summary>
    ''' Unlike the registered documents above, this document and myXMLDocAppGraph are created along
    ''' with the object, so they are never Nothing after construction. The App and GApp document and
    ''' node fields beside them start as Nothing.
    ''' </summary>
    Private myXMLDocApp As New CubePlayerXmlDocument()
    Private mvarRegisteredTableStylesDocumentApp As CubePlayerXmlDocument
    Private mvarRegisteredTableStylesUserNodeApp As XmlNode
    Private mvarRegisteredTableStylesNodeApp As XmlNode


    Private mvarRegisteredGraphStylesDocumentGApp As CubePlayerXmlDocument
    Private mvarRegisteredGraphStylesUserNodeGApp As XmlNode
    Private mvarRegisteredGraphStylesNodeGApp As XmlNode

    Private myXMLAppGraph As String
    Private myXMLDocAppGraph As New CubePlayerXmlDocument()
#End Region

    ''' <summary>
    ''' Builds a client rooted at MyRootFolder when that folder exists, and otherwise at
    ''' Documents\GarroTix.CubePlayer.Client. It resolves the current machine and user, creates
    ''' the per-user folders and loads every registered configuration.
    ''' </summary>
    Public Sub New(ByVal MyRootFolder As String)
        MyBase.New()


        ' DirectoryInfo throws for a Nothing or empty path, so an empty MyRootFolder fails here
        ' instead of reaching the fallback below. Only a well-formed path that does not exist
        ' falls back.
        Dim myPath As New System.IO.DirectoryInfo(MyRootFolder)
        ' Read before the existence check because the fallback root depends on it. The other two
        ' constructors read it only after the identity step.
        mvarPersonalFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) 'SC1469SX52ME6W  nov 08, 2011

        ' Exists is checked once, at construction, so a folder created later is not picked up. For
        ' example, an existing D:\Shared\CP is used as given, while a missing D:\Missing gives the
        ' Documents folder plus \GarroTix.CubePlayer.Client.
        If myPath.Exists = True Then
            ' read exported files from correct location
            mvarRootFolder = MyRootFolder
        Else
            mvarRootFolder = mvarPersonalFolder + "\GarroTix.CubePlayer.Client"
        End If
        ' get the name for the currently logged on user
        Dim m_WindowsIdentity As System.Security.Principal.WindowsIdentity
        m_WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent

        mvarMachineName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentMachineName()

        ' With an identity, all three names come from it. Without one, the parameterless lookups
        ' are used and the account name is first set to the plain user name.
        If m_WindowsIdentity Is Nothing = False Then
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName(m_WindowsIdentity)
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName(m_WindowsIdentity)
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentAccountName(m_WindowsIdentity)
        Else
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName()
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
        End If

        If mvarUserName = "" OrElse mvarDomainName = "" Then
        Else
            mvarAccountName = mvarDomainName & "\" & mvarUserName
        End If


        ' Example: root C:\CP gives C:\CP\QueryWorkspaces, C:\CP\QueryDashBoards,
        ' C:\CP\QueryDynamicDocuments and C:\CP\QueryStaticReports. A root that already ends in a
        ' backslash yields a doubled separator.
        mvarWorkspaceDirectory = String.Concat(mvarRootFolder, "\QueryWorkspaces")
        mvarDashBoardDirectory = String.Concat(mvarRootFolder, "\QueryDashBoards")
        mvarDynamicDocumentDirectory = String.Concat(mvarRootFolder, "\QueryDynamicDocuments")
        mvarStaticReportDirectory = String.Concat(mvarRootFolder, "\QueryStaticReports")
        mvarRegisteredProjectsFileName = ""
        ' The collections and the server client are assigned before the directory setup and the
        ' configuration reads. Any of those calls that use these fields therefore find them set
        ' rather than Nothing.
        mvarProjects = New Projects(Me)
        mvarQueryDashBoards = New QueryDashBoards(Me)
        mvarStaticReports = New StaticReports(Me)
        mvarDynamicDocuments = New QueryDynamicDocuments(Me)
        mvarTableStyles = New QueryTableSettings()
        mvarQueryGraphColorSchemas = New QueryGraphColorSchemas()
        mvarCPGraph2DSettings = New CPGraph2DSettings()
        mvarInteropAdomdServerClient = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client


        ' Order matters: every folder field and collection is assigned before this call, and the
        ' directories are set up before any configuration is read. Moving a Read call above this
        ' line would run it before the working folders are prepared.
        InitailiseWorkingDirectories()
        ReadProjectConfiguration()
        ReadDashBoardConfiguration()
        ReadStaticReportConfiguration()
        ReadDynamicDocumentConfiguration()
        ReadTableStyleConfiguration()
        ReadGraphSettingsConfiguration()

        Dim currProjects As Projects = Me.Projects
        Dim currQueryDashBoards As QueryDashBoards = Me.QueryDashBoards
        Dim currStaticReports As StaticReports = Me.StaticReports
        Dim currDynamicDocuments As QueryDynamicDocuments = Me.QueryDynamicDocuments
        Dim currTableStyles As QueryTableSettings = TableStyles
        Dim currQueryGraphColorSchemas As QueryGraphColorSchemas = Me.QueryGraphColorSchemas
        Dim currCPGraph2DSettings As CPGraph2DSettings = Me.CPGraph2DSettings

    End Sub

    ''' <summary>
    ''' Always roots the client at Documents\GarroTix.CubePlayer.Client. There is no
    ''' caller-supplied folder, and the edition keeps its default value.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Dim m_WindowsIdentity As System.Security.Principal.WindowsIdentity
        m_WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent

        mvarMachineName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentMachineName()

        If m_WindowsIdentity Is Nothing = False Then
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName(m_WindowsIdentity)
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName(m_WindowsIdentity)
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentAccountName(m_WindowsIdentity)
        Else
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName()
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
        End If

        If mvarUserName = "" OrElse mvarDomainName = "" Then
        Else
            mvarAccountName = mvarDomainName & "\" & mvarUserName
        End If

        ' The root is fixed under Documents; unlike the folder-taking constructor, no existence
        ' check is made and no caller path is considered.
        mvarPersonalFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) 'SC1469SX52ME6W  nov 08, 2011
        mvarRootFolder = String.Concat(mvarPersonalFolder, "\GarroTix.CubePlayer.Client")
        mvarWorkspaceDirectory = String.Concat(mvarRootFolder, "\QueryWorkspaces")
        mvarDashBoardDirectory = String.Concat(mvarRootFolder, "\QueryDashBoards")
        mvarDynamicDocumentDirectory = String.Concat(mvarRootFolder, "\QueryDynamicDocuments")
        mvarStaticReportDirectory = String.Concat(mvarRootFolder, "\QueryStaticReports")
        mvarRegisteredProjectsFileName = ""
        mvarProjects = New Projects(Me)
        mvarQueryDashBoards = New QueryDashBoards(Me)
        mvarStaticReports = New StaticReports(Me)
        mvarDynamicDocuments = New QueryDynamicDocuments(Me)
        mvarTableStyles = New QueryTableSettings()
        mvarQueryGraphColorSchemas = New QueryGraphColorSchemas()
        mvarCPGraph2DSettings = New CPGraph2DSettings()
        mvarInteropAdomdServerClient = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client


        ' Same order as in the folder-taking constructor: directory setup first, then the six
        ' configuration reads in the same sequence.
        InitailiseWorkingDirectories()
        ReadProjectConfiguration()
        ReadDashBoardConfiguration()
        ReadStaticReportConfiguration()
        ReadDynamicDocumentConfiguration()
        ReadTableStyleConfiguration()
        ReadGraphSettingsConfiguration()

        Dim currProjects As Projects = Me.Projects
        Dim currTableStyles As QueryTableSettings = TableStyles
        Dim currQueryDashBoards As QueryDashBoards = Me.QueryDashBoards
        Dim currStaticReports As StaticReports = Me.StaticReports
        Dim currDynamicDocuments As QueryDynamicDocuments = Me.QueryDynamicDocuments
        Dim currCPGraph2DSettings As CPGraph2DSettings = Me.CPGraph2DSettings
    End Sub

    ''' <summary>
    ''' Builds the client the same way as the parameterless constructor, with a fixed root under
    ''' Documents, but first hands CPEdition to EditionClientSet. Because of that order, the edition
    ''' is already in place when the identity lookups, directory setup and configuration reads run.
    ''' </summary>
    Public Sub New(ByVal CPEdition As ProductLevelEnum)
        MyBase.New()
        Me.EditionClientSet = CPEdition

        Dim m_WindowsIdentity As System.Security.Principal.WindowsIdentity
        m_WindowsIdentity = System.Security.Principal.WindowsIdentity.GetCurrent


        mvarMachineName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentMachineName()

        If m_WindowsIdentity Is Nothing = False Then
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName(m_WindowsIdentity)
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName(m_WindowsIdentity)
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentAccountName(m_WindowsIdentity)
        Else
            mvarUserName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
            mvarDomainName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentDomainName()
            mvarAccountName = Global.GarroTix.Common.Network.DirectorySearch.GetCurrentUserName()
        End If

        If mvarUserName = "" OrElse mvarDomainName = "" Then
        Else
            mvarAccountName = mvarDomainName & "\" & mvarUserName
        End If

        ' As in the parameterless constructor, the root does not depend on any argument, so the
        ' edition does not change where files are read from.
        mvarPersonalFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.Personal) 'SC1469SX52ME6W  nov 08, 2011
        mvarRootFolder = String.Concat(mvarPersonalFolder, "\GarroTix.CubePlayer.Client")
        mvarWorkspaceDirectory = String.Concat(mvarRootFolder, "\QueryWorkspaces")
        mvarDashBoardDirectory = String.Concat(mvarRootFolder, "\QueryDashBoards")
        mvarDynamicDocumentDirectory = String.Concat(mvarRootFolder, "\QueryDynamicDocuments")
        mvarStaticReportDirectory = String.Concat(mvarRootFolder, "\QueryStaticReports")
        mvarRegisteredProjectsFileName = ""
        mvarProjects = New Projects(Me)
        mvarQueryDashBoards = New QueryDashBoards(Me)
        mvarStaticReports = New StaticReports(Me)
        mvarDynamicDocuments = New QueryDynamicDocuments(Me)
        mvarTableStyles = New QueryTableSettings()
        mvarQueryGraphColorSchemas = New QueryGraphColorSchemas()
        mvarCPGraph2DSettings = New CPGraph2DSettings()
        mvarInteropAdomdServerClient = New Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Client


        ' Runs the directory setup and the six reads in the same order as the other constructors,
        ' after the edition and all fields are assigned.
        InitailiseWorkingDirectories()
        ReadProjectConfiguration()
        ReadDashBoardConfiguration()
        ReadStaticReportConfiguration()
        ReadDynamicDocumentConfiguration()
        ReadTableStyleConfiguration()
        ReadGraphSettingsConfiguration()

        Dim currProjects As Projects = Me.Projects
        Dim currTableStyles As QueryTableSettings = TableStyles
        Dim currQueryDashBoards As QueryDashBoards = Me.QueryDashBoards
        Dim currStaticReports As StaticReports = Me.StaticReports
        Dim currDynamicDocuments As QueryDynamicDocuments = Me.QueryDynamicDocuments
        Dim currCPGraph2DSettings As CPGraph2DSettings = Me.CPGraph2DSettings

    End Sub

    '+CPBL
    Public Property SetIsCubePlayerUseNonFormatedValue() As Boolean
        Get
            ' Despite the Set prefix, this and the other properties down to
            ' SetIsCubePlayerUseDoubleBlanksValue are plain getters and setters over the fields
            ' above. They have no validation and no side effects.
            Return IsCubePlayerUseNonFormatedValue
        End Get
        Set(ByVal Value As Boolean)
            IsCubePlayerUseNonFormatedValue = Value
        End Set
    End Property

    ''' <summary>
    ''' Starts as two spaces; any string stored here, including an empty one or Nothing, is returned
    ''' unchanged.
    ''' </summary>
    Public Property SetCubePlayerStringForcedLineBreak() As String
        Get
            Return IsCubePlayerStringForcedLineBreak
        End Get
        Set(ByVal Value As String)
            IsCubePlayerStringForcedLineBreak = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the IsCubePlayerUseX5 flag directly; it stays False until set.
    ''' </summary>
    Public Property SetCubePlayerUseX5() As Boolean
        Get
            Return IsCubePlayerUseX5
        End Get
        Set(ByVal Value As Boolean)
            IsCubePlayerUseX5 = Value
        End Set
    End Property

    ''' <summary>
    ''' Stored as given, with no check that the value names an existing application or path.
    ''' </summary>
    Public Property OpenWithApplication() As String
        Get
            Return sOpenWithApplication
        End Get
        Set(ByVal Value As String)
            sOpenWithApplication = Value
        End Set
    End Property

    Public Property OpenExcelWithApplication() As String
        Get
            Return sOpenExcelWithApplication
        End Get
        Set(ByVal Value As String)
            sOpenExcelWithApplication = Value
        End Set
    End Property

    Public Property CPupdateLocation() As String
        Get
            Return sCPupdateLocation
        End Get
        Set(ByVal Value As String)
            sCPupdateLocation = Value
        End Set
    End Property

    Public Property UserSelectedLicenseMod() As String
        Get
            Return sUserSelectedLicenseMod
        End Get
        Set(ByVal Value As String)
            sUserSelectedLicenseMod = Value
        End Set
    End Property

    Public Property HelpFilePath() As String
        Get
            Return sHelpFilePath
        End Get
        Set(ByVal Value As String)
            sHelpFilePath = Value
        End Set
    End Property

    Public Property SetCubePlayerUseX6() As Boolean
        Get
            Return IsCubePlayerUseX6
        End Get
        Set(ByVal Value As Boolean)
            IsCubePlayerUseX6 = Value
        End Set
    End Property

    ''' <summary>
    ''' SetCubePlayerSX5, SX6 and SX7 each wrap their own string field and start empty.
    ''' </summary>
    Public Property SetCubePlayerSX5() As String
        Get
            Return sIsCubePlayerSX5
        End Get
        Set(ByVal Value As String)
            sIsCubePlayerSX5 = Value
        End Set
    End Property

    Public Property SetCubePlayerSX6() As String
        Get
            Return sIsCubePlayerSX6
        End Get
        Set(ByVal Value As String)
            sIsCubePlayerSX6 = Value
        End Set
    End Property

    Public Property SetCubePlayerSX7() As String
        Get
            Return sIsCubePlayerSX7
        End Get
        Set(ByVal Value As String)
            sIsCubePlayerSX7 = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 1000 until a caller stores another value.
    ''' </summary>
    Public Property AutoSizeRowTreshold() As Integer
        Get
            Return iAutoSizeRowTreshold
        End Get
        Set(ByVal Value As Integer)
            ' Stored without checks, so a value of 0 or below is kept as given.
            iAutoSizeRowTreshold = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns 150 until a caller stores another value.
    ''' </summary>
    Public Property AutoSizeColTreshold() As Integer
        Get
            Return iAutoSizeColTreshold
        End Get
        Set(ByVal Value As Integer)
            ' Stored without checks, like the row threshold.
            iAutoSizeColTreshold = Value
        End Set
    End Property

    Public Property SetIsCubePlayerHeirarchyShortNameValue() As Boolean
        Get
            Return IsCubePlayerHeirarchyShortNameValue
        End Get
        Set(ByVal Value As Boolean)
            IsCubePlayerHeirarchyShortNameValue = Value
        End Set
    End Property

    Public Property SetIsCubePlayerUseDoubleBlanksValue() As Boolean
        Get
            Return IsCubePlayerUseDoubleBlanksValue
        End Get
        Set(ByVal Value As Boolean)
            IsCubePlayerUseDoubleBlanksValue = Value
        End Set
    End Property
    '-CPBL


    Public ReadOnly Property DefaultQueryGraphColorSchema() As QueryGraphColorSchema
        Get

            ' The Nothing test comes first and AndAlso short-circuits, so Count is never read on
            ' Nothing. The result is the first schema flagged IsDefault in enumeration order, and
            ' schemas flagged after it are never reached. Example: with A (not default), B
            ' (default) and C (default), B is returned.
            If (Not (Me.QueryGraphColorSchemas Is Nothing) AndAlso Me.QueryGraphColorSchemas.Count > 0) Then
                ' Reads through the QueryGraphColorSchemas property on each use rather than the
                ' field.
                For Each currQueryGraphColorSchema As QueryGraphColorSchema In Me.QueryGraphColorSchemas
                    If currQueryGraphColorSchema.IsDefault = True Then
                        Return currQueryGraphColorSchema
                    End If
                Next
            End If

            ' Reached when the collection is Nothing, empty, or has no schema flagged as default,
            ' so callers must handle a Nothing result.
            Return Nothing

        End Get
    End Property

End Class
