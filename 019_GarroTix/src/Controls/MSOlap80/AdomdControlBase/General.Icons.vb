' Gives every name a consecutive integer from 0 in declaration order, and no two names share a
' value. The blank-line groups gather related names, such as folders and solutions, designer and
' editor, data areas, edit commands, printing, help, table, graph, documents, generators, reports
' and sets. Those groups only organise the source. The block after icoSetAAA repeats many of these
' ideas under other spellings, such as FolderOpen beside icoFolderOpened or Cube beside icoCube,
' and each of these takes a fresh number. Code that stores or compares these values depends on the
' exact member chosen and on declaration order.
Imports GarroTix.Common

Namespace Controls.MSOlap80.AdomdControlBase

    ''' <summary>
    ''' Values are implicit and run from 0 in declaration order. Blank lines do not change them, so
    ''' inserting, removing or reordering a member renumbers every later one. For example,
    ''' icoFolderClosed is 0, icoDesigner is 6 and icoCubeBrowser is 8. Any store or list keyed by
    ''' these numbers shifts with them, so new members belong at the end.
    ''' </summary>
    Public Enum GeneralIcons16
        icoFolderClosed
        icoFolderOpened
        icoSolutionGroup
        icoSolution
        icoRegistered
        icoReports

        icoDesigner
        icoEditor

        icoCubeBrowser
        icoRowData
        icoColumnData
        icoFilterData
        icoMeasureData
        icoMemberPropertyData

        icoMdxCommand

        icoQuerySettings

        icoParameters

        icoHistory

        ''' <summary>
        ''' The edit commands from icoNew to icoClearAll take the unbroken run 18 to 36, which is 19
        ''' values.
        ''' </summary>
        icoNew
        icoOpen
        icoView
        icoSave
        icoSaveAll
        icoCut
        icoCopy
        icoPaste
        icoUndo
        icoRedo
        icoDelete
        icoRefresh
        ''' <summary>
        ''' icoProperties is 30, the later properties member is 264 and [Property] is 245, so three
        ''' similar names give three unrelated numbers within this enum alone.
        ''' </summary>
        icoProperties
        icoFind
        icoReplace
        icoRename
        icoMoveUp
        icoMoveDown
        icoClearAll

        icoPrinterSetup
        icoPageSetup
        icoPrinter


        icoConfiguration

        icoHelpContents
        icoHelpIndex
        icoHelpSearch

        icoHelpAboutUs
        icoHelpGarroTixOnWeb

        ''' <summary>
        ''' The table commands icoTableDisplay to icoTableChangeAxes are 46 to 52.
        ''' icoTableExceptions (49) is separate from the four icoTableExceptionsAll to
        ''' icoTableExceptionsLow members, which are 170 to 173.
        ''' </summary>
        icoTableDisplay
        icoTableSettings
        icoTableShowAs
        icoTableExceptions
        icoTableExtract
        icoTableFilter
        icoTableChangeAxes

        icoFunctions

        icoDocumentClose
        icoDocumentCloseAll
        icoApplicationClose

        icoGraphDisplay

        icoMoveFirst
        icoMoveLast
        icoMovePrevious
        icoMoveNext

        ''' <summary>
        ''' An area member is not a fixed distance from its data member. icoCubeBrowser 8 maps to
        ''' icoCubeBrowserArea 62 and icoRowData 9 to 63, an offset of 54. icoMemberDataArea (66)
        ''' has no data counterpart, so icoMeasureDataArea is 67 against icoMeasureData 12, an
        ''' offset of 55.
        ''' </summary>
        icoCubeBrowserArea
        icoRowDataArea
        icoColumnDataArea
        icoFilterDataArea
        icoMemberDataArea
        icoMeasureDataArea
        icoMemberPropertyDataArea

        icoMdxCommandArea

        icoQuerySettingsArea

        icoParametersArea

        icoHistoryArea

        icoSetFunctionArea

        icoAverage
        icoDifference
        icoFull
        icoMaxMin
        icoNormal
        icoPartial
        icoPercentInSeries
        icoPercentInSet
        icoRank
        icoSimple
        icoSums

        ''' <summary>
        ''' icoGraphType is 85, and the eleven graph kinds after it run from icoGraphTypeBar 86 to
        ''' icoGraphTypeRadar 96, so a kind's position in that run is its value minus 86.
        ''' </summary>
        icoGraphType

        icoGraphTypeBar
        icoGraphTypeStackedBar
        icoGraphTypePie
        icoGraphTypeArea
        icoGraphTypeLine
        icoGraphTypeBubble
        icoGraphTypeCandle
        icoGraphTypeHiLo
        icoGraphTypeHiLoOpenClose
        icoGraphTypePolar
        icoGraphTypeRadar

        icoGraphTools
        icoGraphSettings

        icoGraphLegends
        icoGraphGridLines
        icoGraphSelectedMeasure

        icoDocument
        icoParameter

        icoViewDesigner
        icoViewEditor

        icoRun

        icoDocumentGroup
        icoDocumentPanel

        icoCubeConnected
        icoCubeUnknown

        icoStaticReport
        icoStaticReports

        icoDynamicDocument

        icoDashBoard

        icoExcel
        icoAcrobat
        icoHtml
        icoNewsPapers
        icoNewsPaper

        ''' <summary>
        ''' icoCubePlayerIcon is 120, the last value before the dimension members, which start at
        ''' 121 with icoStandardDimensions.
        ''' </summary>
        icoCubePlayerIcon

        ''' <summary>
        ''' These numbers belong to this enum only. They are not the IconIndex values used by
        ''' FormDCResultsSource, and icoProperties here differs from OlapIcons16.icoProperties.
        ''' </summary>
        icoStandardDimensions
        icoTimeDimensions
        icoMeasureDimensions
        icoNamedSetDimensions

        icoAddCubeDimensions

        icoAddRemoveObjects

        icoAddDocumentGroup
        icoAddDocumentPanel
        icoRemoveDocumentGroup
        icoRemoveDocumentPanel

        icoQueryLayout

        icoNewDesignerItem
        icoNewEditorItem
        icoNewDocumentItem
        icoNewLayoutItem

        icoRemoteFilesRepository
        icoRemoteFilesRepositoryRoot
        icoRemoteFilesRepositoryFile

        ''' <summary>
        ''' icoServer, icoDatabase and icoCube are 139, 140 and 141 here, while OlapIcons16.Server,
        ''' Database and Cube are 3, 4 and 5, so a raw number taken from one enum names a different
        ''' item in the other.
        ''' </summary>
        icoServer
        icoDatabase
        icoCube

        icoDocumentFilter
        icoMeasureStandard
        icoMeasureCalculated

        icoMemberStandard
        icoMemberCalculated

        icoExistingObject
        icoPrintPicture

        icoAddDocumentToDDGenerator
        icoAddDocumentToSRGenerator
        icoAddToDDGenerator
        icoAddToSRGenerator

        icoDBGenerator
        icoDDGenerator
        icoSRGenerator

        icoTableSubTotals

        icoSearchMembers

        icoMoveToRow
        icoMoveToColumn
        icoMoveToFilter

        icoSetFunction

        icoTableIsolate

        icoABCAnalysis

        icoLocalRepository

        icoABCSimulation
        icoComment

        icoButtonHelp
        icoButtonOK
        icoButtonCancel

        icoTableExceptionsAll
        icoTableExceptionsHigh
        icoTableExceptionsMiddle
        icoTableExceptionsLow

        icoExport
        icoImport
        icoMailAddressBook
        icoMailAttach
        icoMail
        icoMailExcel

        icoToolTips

        icoSetsDifference
        icoSetsIntersect
        icoSetsUnion

        icoReportDataSource
        icoReportReport
        icoReportResource

        icoReportServer
        icoReportServers

        icoKPI
        icoOrganizeDimensions
        icoOrganizeMembers

        icoAddPanelsToDDGenerator
        icoAddPanelsToSRGenerator
        icoAddPanelToDDGenerator
        icoAddPanelToSRGenerator

        icoFunctionActive

        icoNewLocalRepository

        icoSaveAsStaticReport
        icoSetsOrganize
        icoDimensionFunction
        icoNamedSetDefinition
        icoGenerateEnabled
        icoMasterCatalog

        icoButtonClick
        icoButtonOn
        icoDropDown
        icoSortAZ
        icoSortZA

        ''' <summary>
        ''' icoSetsPushToFiltersDB is 209, so icoSetA, icoSetAA and icoSetAAA follow as 210, 211 and
        ''' 212.
        ''' </summary>
        icoSetsPushToFiltersDB

        ''' <summary>
        ''' New members go after this one so that every earlier value stays where it is.
        ''' </summary>
        icoSetA
        icoSetAA
        icoSetAAA
        ' The names GetIcon and the main window ask for, added at the end so the numbers above stay.
        HistoryEditor
        ''' <summary>
        ''' FolderOpen is 214 and has no link to icoFolderOpened at 1. HistoryEditor, the first name
        ''' of this block, is 213.
        ''' </summary>
        FolderOpen
        DocumentQueryResultsGreen
        StyleWhite
        ICON_WORKSPACE
        ICON_PROJECT
        ICON_CUBEEXPLORER
        ICON_FUNCTIONSMANAGEMENT
        ICON_MEASUREDEFINITION
        ICON_ABC
        ICON_DESIGNERDATA
        ''' <summary>
        ''' ICON_FIND (224), Find (244), editfind (289) and icoFind (31) are four separate values,
        ''' so a comparison against one never matches the others.
        ''' </summary>
        ICON_FIND
        ICON_COMMENT
        ICON_FILTER
        ICON_GRAPH2DSTYLE
        ICON_OPTIONS
        ICON_COMMAND_MDX
        ICON_OBJECTPROPERTY
        ICON_DIMENSIONFUNCTION
        ListInSolutionExplorer
        WorkspaceExplorer
        DataComparison
        VariablesFunctions
        CubeDescription
        Pareto
        Member_data
        Comment
        Filter
        CubeFireSection
        Cube
        DataExport
        Find
        ''' <summary>
        ''' The brackets let the keyword Property serve as a member name, and its value is 245.
        ''' </summary>
        [Property]
        SetFunctions
        datasourceview
        datasource
        solution
        repository
        mdxdesigner
        OlapCube
        dataaddtorows
        dataaddtocolumns
        dataaddtomeasures
        dataaddtofilter
        dataaddtomemberproperty
        mdxcommand
        paramaters
        history
        querysettings
        tabledisplay
        newfunction
        properties
        cubestructure
        rowarea
        columnarea
        filterarea
        memberarea
        measurearea
        memberpropertyarea
        scriptarea
        settingsarea
        tablesettings
        graphsettings
        paramaterarea
        historyarea
        documentfilter
        subtotal
        setfunctionarea
        abcanalysis
        localrepository
        simulation
        graphdisplay
        repoitemserver
        repoitemdatabase
        repoitemroot
        reportreport
        ''' <summary>
        ''' editfind is 289, the highest value, which gives 290 members in all.
        ''' </summary>
        editfind
    End Enum
End Namespace
