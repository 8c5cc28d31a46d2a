' Holds the state of one static query result, which the rest of the class displays as a grid and a
' graph. That state covers the report panel it belongs to, the column, row and filter hierarchies
' and the measures. It also keeps a large set of display settings: cell formats, hidden and
' inserted rows and columns, sizes, colours, zoom, ranges, subtotal, stripe and graph options. The
' constructor ties a new instance to a panel and resets the main collections, while clone builds a
' copy whose collections can change apart from the source. Most settings are plain fields or
' pass-through properties. Most dictionary-valued properties create an empty dictionary on read
' when their field is Nothing, so readers get an object without a null test.
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

    ' Ovo moze biti mala hack klasa !
    ' Zbog porecivosti samo dodvanje novih AP a ne brisanje postojecih !!!!

    Private Const EMPTY_SPACE As String = " "

    Private Const TOKEN_MEASURES_LEVEL_CAPTION As String = "MeasuresLevel"

    ''' <summary>
    ''' Panel this result belongs to, set once from the constructor argument; clone passes the same
    ''' reference on, so a source and all its clones point at one panel.
    ''' </summary>
    Private mvarQueryStaticReportPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel
    ''' <summary>
    ''' Row and filter hierarchy collections; the constructor gives each instance its own empty
    ''' objects, and clone replaces them so a clone never holds the source's collection objects.
    ''' </summary>
    Private mvarRowHeirarchies As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
    Private mvarFilterHeirarchies As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies

    ''' <summary>
    ''' Measures of the result; created empty in the constructor, and rebuilt entry by entry in
    ''' clone when it isn't Nothing.
    ''' </summary>
    Private mvarQueryMeasures As QueryMeasures
    Private mvarQueryGraph2DAllMembers As QueryGraph2DAllMembers
    ''' <summary>
    ''' Starts False in the constructor and is carried over unchanged by clone through
    ''' MemberwiseClone.
    ''' </summary>
    Private mvarIsValid As Boolean

    ''' <summary>
    ''' The constructor assigns Nothing to both; for an enum field that means the enum's zero value,
    ''' not an empty reference.
    ''' </summary>
    Private mvarDisplayMode As DisplayModeEnum
    Private mvarResultsMode As GridResultsModeEnum
    ''' <summary>
    ''' Untyped System.Array, so neither rank nor element type is fixed by this declaration; nothing
    ''' here allocates it, and it stays Nothing until assigned.
    ''' </summary>
    Private mvarDataArray As System.Array

    Private mvarMeasureSpecified As Boolean

    Private mvarMeasureAxisPosition As System.Int32

    Private mvarIsMeasureChecked As Boolean

    Private mvarLastMeasureName As String

    Private mvarIsKPIdefined As Boolean

    ''' <summary>
    ''' Both lengths are reset to 0 by the constructor, so a fresh instance reports zero for each
    ''' until they are set.
    ''' </summary>
    Private mvarTableRowHeaderLength As Integer
    Private mvarTableColumnHeaderLength As Integer

    ''' <summary>
    ''' Set to an empty string by the constructor rather than left as Nothing, so string calls on it
    ''' are valid straight after construction.
    ''' </summary>
    Private mvarFilterCaption As String
    ''' <summary>
    ''' Value-formatting flags, all False at construction; as value fields they are copied as they
    ''' stand by clone.
    ''' </summary>
    Private bIsNonFormatedValue As Boolean = False
    Private bIsFormatShortNoZeros As Boolean = False
    Private bIsFormatShort As Boolean = False
    Private bIsCPNonFormatedValue As Boolean = False
    ''' <summary>
    ''' The current and the _PreviousView flag are separate fields; setting one does not change the
    ''' other, so code that needs both in step must set both.
    ''' </summary>
    Private bNormalPlusSubTotalView As Boolean = False
    Private bNormalPlusSubTotalView_PreviousView As Boolean = False

    ''' <summary>
    ''' Row colouring uses a flag plus two strings that start empty; none of the three updates the
    ''' others.
    ''' </summary>
    Private bDoIHaveRowColors As Boolean = False
    Private RowColorsHierarchy As String = ""
    Private RowColorsMembers As String = ""

    ''' <summary>
    ''' Column colouring mirrors the row colouring fields: an independent flag and two strings
    ''' starting empty.
    ''' </summary>
    Private bDoIHaveColumnColors As Boolean = False
    Private ColumnColorsHierarchy As String = ""
    Private ColumnColorsMembers As String = ""

    ''' <summary>
    ''' Public field starting at 0, so any caller can write it directly with no check on its range.
    ''' </summary>
    Public MeasureAxis As Integer = 0

    ''' <summary>
    ''' Field initializers in this class run before this body, so every field declared with a value
    ''' already holds it here. The body then sets the panel, clears validity and both modes, creates
    ''' empty hierarchy and measure collections, and blanks the last measure name, KPI flag, header
    ''' lengths and filter caption.
    ''' </summary>
    Public Sub New(ByRef MyQueryStaticReportPanel As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportPanel)
        ' ByRef only lets the constructor reassign the caller's variable, which it does not do;
        ' the field keeps a reference to the same panel object.
        mvarQueryStaticReportPanel = MyQueryStaticReportPanel
        mvarIsValid = False
        mvarDisplayMode = Nothing
        mvarResultsMode = Nothing
        ' Column, row and filter collections are each a new empty object, so no two results share
        ' them at construction.
        mvarColumnHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        mvarRowHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        mvarFilterHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        mvarQueryMeasures = New QueryMeasures
        ' The last measure name starts as an empty string, not Nothing, so comparisons against it
        ' work before any measure is recorded.
        mvarLastMeasureName = ""
        mvarIsKPIdefined = False
        mvarTableRowHeaderLength = 0
        mvarTableColumnHeaderLength = 0
        mvarFilterCaption = ""
    End Sub

    ''' <summary>
    ''' Builds a copy whose collection fields can change without touching the source. The two
    ''' Microsoft.VisualBasic.Collection fields for subtotals are not replaced, so both results keep
    ''' using the same objects. Any guarded collection that is Nothing in the source stays Nothing
    ''' in the clone, because MemberwiseClone carried the Nothing across and the guarded copy is
    ''' skipped.
    ''' </summary>
    Public Function clone() As QueryStaticResult
        Dim DstqsrResult As New QueryStaticResult(mvarQueryStaticReportPanel)

        ' MemberwiseClone makes a shallow copy. Value fields such as counts, flags and zoom are
        ' copied, and the panel, the data array, the graph members and both bitmaps stay shared
        ' with the source. The hierarchy collections, the measures and every Dictionary and List
        ' field are then given to the clone as copies of their own, so adding a cell format or
        ' hidden row through the clone leaves the source as it was. Assigning the Object result
        ' without a cast compiles only with Option Strict Off.
        DstqsrResult = Me.MemberwiseClone
        ' New empty collections come first, then the loops fill them in the source's enumeration
        ' order, so the clone lists the same hierarchies in the same order on each axis.
        DstqsrResult.mvarColumnHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        DstqsrResult.mvarRowHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        DstqsrResult.mvarFilterHeirarchies = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        ' Enumerates the source collection while adding to a different object, so the source is
        ' never modified during its own enumeration.
        For Each MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy In mvarColumnHeirarchies
            DstqsrResult.mvarColumnHeirarchies.Add(MyHeirarchy)
        Next
        For Each MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy In mvarRowHeirarchies
            DstqsrResult.mvarRowHeirarchies.Add(MyHeirarchy)
        Next
        For Each MyHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy In mvarFilterHeirarchies
            DstqsrResult.mvarFilterHeirarchies.Add(MyHeirarchy)
        Next
        ' When the source field is Nothing, the clone keeps Nothing from MemberwiseClone instead
        ' of getting an empty QueryMeasures.
        If Not mvarQueryMeasures Is Nothing Then
            DstqsrResult.mvarQueryMeasures = New QueryMeasures
            For Each MyQueryMeasure As QueryMeasure In mvarQueryMeasures
                DstqsrResult.mvarQueryMeasures.Add(MyQueryMeasure)
            Next
        End If
        ' Each Dictionary copy constructor takes every key and value of the source. Entries here
        ' are strings, integers and Color values, so changing an entry in one result never shows
        ' in the other. The copy uses the default key comparer, not any custom comparer the source
        ' dictionary may have had.
        If Not UserGroupsCollection Is Nothing Then DstqsrResult.UserGroupsCollection = New Dictionary(Of String, String)(UserGroupsCollection)
        If Not ColumnCollection Is Nothing Then DstqsrResult.ColumnCollection = New Dictionary(Of String, String)(ColumnCollection)
        If Not ColumnOriginalCollection Is Nothing Then DstqsrResult.ColumnOriginalCollection = New Dictionary(Of String, String)(ColumnOriginalCollection)
        If Not SortOrderColHierarchyCollection Is Nothing Then DstqsrResult.SortOrderColHierarchyCollection = New Dictionary(Of String, String)(SortOrderColHierarchyCollection)
        If Not SortOrderRowHierarchyCollection Is Nothing Then DstqsrResult.SortOrderRowHierarchyCollection = New Dictionary(Of String, String)(SortOrderRowHierarchyCollection)
        If Not mvarCellsFormat Is Nothing Then DstqsrResult.mvarCellsFormat = New Dictionary(Of String, String)(mvarCellsFormat)
        If Not mvarHidenRowsList Is Nothing Then DstqsrResult.mvarHidenRowsList = New Dictionary(Of String, String)(mvarHidenRowsList)
        If Not mvarHidenColsList Is Nothing Then DstqsrResult.mvarHidenColsList = New Dictionary(Of String, String)(mvarHidenColsList)
        ' Width and height dictionaries are keyed by Integer, so their copies keep the same
        ' integer keys; the same Nothing guard applies.
        If Not mvarColumnWidthCollection Is Nothing Then DstqsrResult.mvarColumnWidthCollection = New Dictionary(Of Integer, Integer)(mvarColumnWidthCollection)
        If Not mvarRowHeightCollection Is Nothing Then DstqsrResult.mvarRowHeightCollection = New Dictionary(Of Integer, Integer)(mvarRowHeightCollection)
        If Not mvarHierarchyStyleCollection Is Nothing Then DstqsrResult.mvarHierarchyStyleCollection = New Dictionary(Of String, String)(mvarHierarchyStyleCollection)
        If Not mvarGraphExcludedSeriesList Is Nothing Then DstqsrResult.mvarGraphExcludedSeriesList = New Dictionary(Of Integer, String)(mvarGraphExcludedSeriesList)
        If Not mvarMG_ManualRowsColumnToMergeCollection Is Nothing Then DstqsrResult.mvarMG_ManualRowsColumnToMergeCollection = New Dictionary(Of String, Integer)(mvarMG_ManualRowsColumnToMergeCollection)
        If Not mvarGraphColorSchema Is Nothing Then DstqsrResult.mvarGraphColorSchema = New Dictionary(Of Integer, Color)(mvarGraphColorSchema)
        If Not mvarHierarchyChangedCaptions Is Nothing Then DstqsrResult.mvarHierarchyChangedCaptions = New Dictionary(Of String, String)(mvarHierarchyChangedCaptions)
        If Not mvarInsertedCellsFormat Is Nothing Then DstqsrResult.mvarInsertedCellsFormat = New Dictionary(Of String, String)(mvarInsertedCellsFormat)
        If Not mvarInsertedCellsContent Is Nothing Then DstqsrResult.mvarInsertedCellsContent = New Dictionary(Of String, String)(mvarInsertedCellsContent)
        If Not mvarInsertedRowsList Is Nothing Then DstqsrResult.mvarInsertedRowsList = New Dictionary(Of String, String)(mvarInsertedRowsList)
        If Not mvarInsertedColsList Is Nothing Then DstqsrResult.mvarInsertedColsList = New Dictionary(Of String, String)(mvarInsertedColsList)
        ' These two hierarchy width dictionaries have no initializer, so they are Nothing unless
        ' assigned; the guard leaves them Nothing in the clone.
        If Not mvarColumnHierarchyWidthCollection Is Nothing Then DstqsrResult.mvarColumnHierarchyWidthCollection = New Dictionary(Of String, Integer)(mvarColumnHierarchyWidthCollection)
        If Not mvarRowHierarchyWidthCollection Is Nothing Then DstqsrResult.mvarRowHierarchyWidthCollection = New Dictionary(Of String, Integer)(mvarRowHierarchyWidthCollection)
        ' Range lists are copied the same way; they have no initializer either, so on an instance
        ' where they were never assigned all four stay Nothing in the clone.
        If Not RangeMinimum Is Nothing Then DstqsrResult.RangeMinimum = New List(Of Double)(RangeMinimum)
        If Not RangeMaximum Is Nothing Then DstqsrResult.RangeMaximum = New List(Of Double)(RangeMaximum)
        If Not RangeForeColor Is Nothing Then DstqsrResult.RangeForeColor = New List(Of System.Drawing.Color)(RangeForeColor)
        If Not RangeBackColor Is Nothing Then DstqsrResult.RangeBackColor = New List(Of System.Drawing.Color)(RangeBackColor)

        Return DstqsrResult
    End Function

    ''' <summary>
    ''' Public _QTR flags default to True except bDoWeHaveRestrictions_QTR, which starts False; as
    ''' value fields, clone copies whatever they currently hold.
    ''' </summary>
    Public bDoWeHaveRestrictions_QTR As Boolean = False
    Public sPswd_QTR As String = ""
    Public bAddDimension_QTR As Boolean = True
    Public bRemoveDimension_QTR As Boolean = True
    Public bRemove_QTR As Boolean = True
    Public bIsolate_QTR As Boolean = True
    Public bDrillDown_QTR As Boolean = True
    Public bDrillUp_QTR As Boolean = True
    Public bFilter_QTR As Boolean = True
    Public bPushToFilter_QTR As Boolean = True
    Public bMoveToAxis_QTR As Boolean = True
    Public bPushAndReplace_QTR As Boolean = True
    Public bReplaceDimension_QTR As Boolean = True
    Public bDrillThrough_QTR As Boolean = True
    Public bOrganizeMembers_QTR As Boolean = True
    Public bCreateMeasure_QTR As Boolean = True
    Public bAddRemoveMembers_QTR As Boolean = True
    Public bOther As Boolean = True
    Public bAddFunction_QTR As Boolean = True
    Public bShowMe_QTR As Boolean = True
    Public bHowMany_QTR As Boolean = True
    ''' <summary>
    ''' Blank row and column, short-name and top-subtotal flags are public and start False.
    ''' </summary>
    Public bIsBlanksRow As Boolean = False
    Public bIsBlanksColumns As Boolean = False
    Public bIsShortHierarchyName As Boolean = False
    Public bIsSubtotalAtTableTop As Boolean = False
    Private IsItOldVersionWithNoFormats As Boolean = False
    Private bDoWeHavePairs As Boolean = False
    ''' <summary>
    ''' Four independent pair strings starting empty, beside a bDoWeHavePairs flag that starts
    ''' False; nothing here keeps the flag and the strings in step.
    ''' </summary>
    Private mvarPairsM1UN As String = ""
    Private mvarPairsM2UN As String = ""
    Private mvarPairsM1Format As String = ""
    Private mvarPairsM2Format As String = ""
    ''' <summary>
    ''' Frozen column count starts at 0 with its own flag; the count and the flag are not derived
    ''' from each other.
    ''' </summary>
    Private iNumberOfFrozenColumns As Integer = 0
    Private bDoWeHaveFrozenColumns As Boolean = False

    Private sUserGroupsName As String = ""
    Private bDoIHaveRowNumbers As Boolean = False
    ''' <summary>
    ''' Row number type defaults to the text N, while the matching column type further down defaults
    ''' to an empty string.
    ''' </summary>
    Private sRowNumbersType As String = "N"

    Private bDoIhaveNewColumnsOrder As Boolean = False
    ''' <summary>
    ''' Public dictionaries created at declaration; since they are plain fields, a caller may
    ''' replace them or set them to Nothing, which is why clone tests each before copying.
    ''' </summary>
    Public UserGroupsCollection As New Dictionary(Of String, String)
    Public ColumnCollection As New Dictionary(Of String, String)
    Public ColumnOriginalCollection As New Dictionary(Of String, String)
    Public SortOrderColHierarchyCollection As New Dictionary(Of String, String)
    Public SortOrderRowHierarchyCollection As New Dictionary(Of String, String)

    Private bDoWeHaveRowSortOrder As Boolean = False
    Private bDoWeHaveColSortOrder As Boolean = False

    ''' <summary>
    ''' Created at declaration; the CellsFormat getter recreates it only if it has been set to
    ''' Nothing.
    ''' </summary>
    Private mvarCellsFormat As New Dictionary(Of String, String)

    ''' <summary>
    ''' Hidden row and column dictionaries, keyed by String, each with a separate flag below that is
    ''' not updated when entries are added.
    ''' </summary>
    Private mvarHidenRowsList As New Dictionary(Of String, String)
    Private mvarHidenColsList As New Dictionary(Of String, String)
    Private bDoWeHaveHidenColsList As Boolean = False
    Private bDoWeHaveHidenRowsList As Boolean = False

    ''' <summary>
    ''' Keyed by Integer; the properties below hand out these same objects, so callers edit them in
    ''' place.
    ''' </summary>
    Private mvarColumnWidthCollection As New Dictionary(Of Integer, Integer)
    Private mvarRowHeightCollection As New Dictionary(Of Integer, Integer)

    Private mvarDoWeHaveHierarchyStyleCollection As Boolean = False
    Private mvarHierarchyStyleCollection As New Dictionary(Of String, String)
    ''' <summary>
    ''' Kept apart from HierarchyStyleCollection: filling or replacing the dictionary does not touch
    ''' this flag, so callers set both.
    ''' </summary>
    Public Property DoWeHaveHierarchyStyleCollection() As Boolean
        Get
            Return mvarDoWeHaveHierarchyStyleCollection
        End Get
        Set(ByVal value As Boolean)
            mvarDoWeHaveHierarchyStyleCollection = value
        End Set
    End Property

    ''' <summary>
    ''' The getter never returns Nothing because it creates an empty dictionary when the field is
    ''' Nothing. The setter stores the given reference itself, so later changes by the caller are
    ''' seen here. A Nothing stored through the setter turns into a new empty dictionary on the next
    ''' read.
    ''' </summary>
    Public Property HierarchyStyleCollection() As Dictionary(Of String, String)
        Get
            If mvarHierarchyStyleCollection Is Nothing Then mvarHierarchyStyleCollection = New Dictionary(Of String, String)
            Return mvarHierarchyStyleCollection
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarHierarchyStyleCollection Is Nothing Then mvarHierarchyStyleCollection = New Dictionary(Of String, String)
            mvarHierarchyStyleCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as HierarchyStyleCollection, with Integer keys and values; the getter
    ''' returns the live dictionary, not a copy.
    ''' </summary>
    Public Property ColumnWidthCollection() As Dictionary(Of Integer, Integer)
        Get
            If mvarColumnWidthCollection Is Nothing Then mvarColumnWidthCollection = New Dictionary(Of Integer, Integer)
            Return mvarColumnWidthCollection
        End Get
        Set(ByVal value As Dictionary(Of Integer, Integer))
            If mvarColumnWidthCollection Is Nothing Then mvarColumnWidthCollection = New Dictionary(Of Integer, Integer)
            mvarColumnWidthCollection = value
        End Set
    End Property


    ''' <summary>
    ''' Same lazy pattern with Integer keys and values; a Nothing stored here becomes a new empty
    ''' dictionary on the next get.
    ''' </summary>
    Public Property RowHeightCollection() As Dictionary(Of Integer, Integer)
        Get
            If mvarRowHeightCollection Is Nothing Then mvarRowHeightCollection = New Dictionary(Of Integer, Integer)
            Return mvarRowHeightCollection
        End Get
        Set(ByVal value As Dictionary(Of Integer, Integer))
            If mvarRowHeightCollection Is Nothing Then mvarRowHeightCollection = New Dictionary(Of Integer, Integer)
            mvarRowHeightCollection = value
        End Set
    End Property

    ''' <summary>
    ''' Trend and forecast settings: a flag, a period count starting at 0 and a type string starting
    ''' empty, each set on its own.
    ''' </summary>
    Private bDoIHaveUserGroups As Boolean = False
    Private bDoWeHaveTrends As Boolean = False
    Private intForecastPeriods As Integer = 0
    Private sForecastType As String = ""

    ''' <summary>
    ''' Max, average, min, stacked and grid-filter flags, all starting False.
    ''' </summary>
    Private bDoWeHaveMax As Boolean = False
    Private bDoWeHaveAverage As Boolean = False
    Private bDoWeHaveMin As Boolean = False
    Private mvarIfStacked As Boolean = False
    Private mvarIsGridFiltered As Boolean = False

    Private sLastTab As String = ""
    ''' <summary>
    ''' A String despite its b prefix, starting empty.
    ''' </summary>
    Private bUserGroupsHierarchy As String = ""
    Private bDoWeHaveRowHeight As Boolean = False
    ''' <summary>
    ''' Row height starts at -1 rather than 0, and DoWeHaveRowheight keeps a separate flag that
    ''' starts False.
    ''' </summary>
    Private mvarRowHeight As Integer = -1
    Private bColapsExpandExtraColumns As Boolean = False
    Private bDoWeHaveY_StartFor_Graph As Boolean = False
    ''' <summary>
    ''' A Double despite its b prefix; Y_Start_For_Graph reads and writes it directly.
    ''' </summary>
    Private bY_Start_For_Graph As Double = 0

    ''' <summary>
    ''' Default cell colours are black text on white.
    ''' </summary>
    Private CellForeColor As Color = Color.Black
    Private CellBackColor As Color = Color.White
    ''' <summary>
    ''' Both zoom factors start at 1 and are Single; their properties store any value without a
    ''' range check.
    ''' </summary>
    Private mvarZoomActual As Single = 1
    Private mvarZoomPrevious As Single = 1
    Private mvarExcelFilePathToLoad As String = ""
    Private mvarExcelFileNameToReplace As String = ""
    Private mvarExcelSheetNameToReplace As String = ""
    Private mvarDoWehaveExcelSheetHasToReplaceSaveData As Boolean = False
    ''' <summary>
    ''' Excluded series keyed by Integer, and manual merge entries keyed by String with Integer
    ''' values.
    ''' </summary>
    Private mvarGraphExcludedSeriesList As New Dictionary(Of Integer, String)
    Private mvarMG_ManualRowsColumnToMergeCollection As New Dictionary(Of String, Integer)

    ''' <summary>
    ''' Table and graph each get a flag, a name string and a Bitmap; both Bitmap fields start
    ''' Nothing.
    ''' </summary>
    Private mvarStilSaSlikom_Tablica As Boolean = False
    Private mvarStilSaSlikom_NazivSlike_Tablica As String = ""
    Private mvarStilSaSlikom_Slika_Tablica As Bitmap
    Private mvarStilSaSlikom_Graf As Boolean = False
    Private mvarStilSaSlikom_NazivSlike_Graf As String = ""
    Private mvarStilSaSlikom_Slika_Graf As Bitmap

    ''' <summary>
    ''' The Excel path, file name and sheet name are plain pass-through strings starting empty, with
    ''' no validation on set.
    ''' </summary>
    Public Property ExcelFilePathToLoad() As String
        Get
            Return mvarExcelFilePathToLoad
        End Get
        Set(ByVal value As String)
            mvarExcelFilePathToLoad = value
        End Set
    End Property

    Public Property ExcelFileNameToReplace() As String
        Get
            Return mvarExcelFileNameToReplace
        End Get
        Set(ByVal value As String)
            mvarExcelFileNameToReplace = value
        End Set
    End Property

    Public Property ExcelSheetNameToReplace() As String
        Get
            Return mvarExcelSheetNameToReplace
        End Get
        Set(ByVal value As String)
            mvarExcelSheetNameToReplace = value
        End Set
    End Property

    Public Property DoWehaveExcelSheetHasToreplaceSaveData() As Boolean
        Get
            Return mvarDoWehaveExcelSheetHasToReplaceSaveData
        End Get
        Set(ByVal value As Boolean)
            mvarDoWehaveExcelSheetHasToReplaceSaveData = value
        End Set
    End Property

    ''' <summary>
    ''' Lazy getter: an empty dictionary is created when the field is Nothing; the setter stores the
    ''' caller's reference as is.
    ''' </summary>
    Public Property GraphExcludedSeriesList() As Dictionary(Of Integer, String)
        Get
            If mvarGraphExcludedSeriesList Is Nothing Then mvarGraphExcludedSeriesList = New Dictionary(Of Integer, String)
            Return mvarGraphExcludedSeriesList
        End Get
        Set(ByVal value As Dictionary(Of Integer, String))
            If mvarGraphExcludedSeriesList Is Nothing Then mvarGraphExcludedSeriesList = New Dictionary(Of Integer, String)
            mvarGraphExcludedSeriesList = value
        End Set
    End Property

    ''' <summary>
    ''' Same lazy pattern as GraphExcludedSeriesList, here with String keys and Integer values.
    ''' </summary>
    Public Property MG_ManualRowsColumnToMergeCollection() As Dictionary(Of String, Integer)
        Get
            If mvarMG_ManualRowsColumnToMergeCollection Is Nothing Then mvarMG_ManualRowsColumnToMergeCollection = New Dictionary(Of String, Integer)
            Return mvarMG_ManualRowsColumnToMergeCollection
        End Get
        Set(ByVal value As Dictionary(Of String, Integer))
            If mvarMG_ManualRowsColumnToMergeCollection Is Nothing Then mvarMG_ManualRowsColumnToMergeCollection = New Dictionary(Of String, Integer)
            mvarMG_ManualRowsColumnToMergeCollection = value
        End Set
    End Property

    Public Property IsItStilSaSlikom_Tablica() As Boolean
        Get
            Return mvarStilSaSlikom_Tablica
        End Get
        Set(ByVal value As Boolean)
            mvarStilSaSlikom_Tablica = value
        End Set
    End Property

    Public Property StilSaSlikom_NazivSlike_Tablica() As String
        Get
            Return mvarStilSaSlikom_NazivSlike_Tablica
        End Get
        Set(ByVal value As String)
            mvarStilSaSlikom_NazivSlike_Tablica = value
        End Set
    End Property

    ''' <summary>
    ''' Stores the given Bitmap reference; the property neither copies the image nor disposes a
    ''' previous one.
    ''' </summary>
    Public Property StilSaSlikom_Slika_Tablica() As Bitmap
        Get
            Return mvarStilSaSlikom_Slika_Tablica
        End Get
        Set(ByVal value As Bitmap)
            mvarStilSaSlikom_Slika_Tablica = value
        End Set
    End Property

    Public Property IsItStilSaSlikom_Graf() As Boolean
        Get
            Return mvarStilSaSlikom_Graf
        End Get
        Set(ByVal value As Boolean)
            mvarStilSaSlikom_Graf = value
        End Set
    End Property

    Public Property StilSaSlikom_NazivSlike_Graf() As String
        Get
            Return mvarStilSaSlikom_NazivSlike_Graf
        End Get
        Set(ByVal value As String)
            mvarStilSaSlikom_NazivSlike_Graf = value
        End Set
    End Property

    Public Property StilSaSlikom_Slika_Graf() As Bitmap
        Get
            Return mvarStilSaSlikom_Slika_Graf
        End Get
        Set(ByVal value As Bitmap)
            mvarStilSaSlikom_Slika_Graf = value
        End Set
    End Property

    ''' <summary>
    ''' No range check, so zero or negative factors are stored as given.
    ''' </summary>
    Public Property ZoomActual() As Single
        Get
            Return mvarZoomActual
        End Get
        Set(ByVal value As Single)
            mvarZoomActual = value
        End Set
    End Property

    ''' <summary>
    ''' Separate from ZoomActual; setting one does not update the other.
    ''' </summary>
    Public Property ZoomPrevious() As Single
        Get
            Return mvarZoomPrevious
        End Get
        Set(ByVal value As Single)
            mvarZoomPrevious = value
        End Set
    End Property

    '----------------------------------------------
    Private bDoIHierarchyChangedCaption As Boolean = False

    ''' <summary>
    ''' Colour schema keyed by Integer; the user-defined flag and the schema name are public fields
    ''' that are also exposed through properties.
    ''' </summary>
    Private mvarGraphColorSchema As New Dictionary(Of Integer, Color)
    Public bGraphColorSchemaUserDefined As Boolean = False
    Public sGraphColorSchemaName As String = ""
    Private mvarHierarchyChangedCaptions As New Dictionary(Of String, String)

    Public Property DoIHierarchyChangedCaption() As Boolean
        Get
            Return bDoIHierarchyChangedCaption
        End Get
        Set(ByVal value As Boolean)
            bDoIHierarchyChangedCaption = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike most dictionary properties here, the getter does not create an empty dictionary.
    ''' After Nothing is assigned through this property or through ITableResult, readers get
    ''' Nothing.
    ''' </summary>
    Public Property GraphColorSchema() As Dictionary(Of Integer, Color) Implements ITableResult.GraphColorSchema
        Get
            Return mvarGraphColorSchema
        End Get
        Set(ByVal value As Dictionary(Of Integer, Color))
            mvarGraphColorSchema = value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the public field bGraphColorSchemaUserDefined, so the property and the
    ''' field always show the same value.
    ''' </summary>
    Public Property GraphColorSchemaUserDefined() As Boolean
        Get
            Return bGraphColorSchemaUserDefined
        End Get
        Set(ByVal value As Boolean)
            bGraphColorSchemaUserDefined = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by the public field sGraphColorSchemaName; writing either changes what the
    ''' ITableResult member returns.
    ''' </summary>
    Public Property GraphColorSchemaName() As String Implements ITableResult.GraphColorSchemaName
        Get
            Return sGraphColorSchemaName
        End Get
        Set(ByVal value As String)
            sGraphColorSchemaName = value
        End Set
    End Property

    ''' <summary>
    ''' Lazy getter like the other dictionary properties; the DoIHierarchyChangedCaption flag is
    ''' kept separately and is not set by this property.
    ''' </summary>
    Public Property HierarchyChangedCaptions() As Dictionary(Of String, String)
        Get
            If mvarHierarchyChangedCaptions Is Nothing Then mvarHierarchyChangedCaptions = New Dictionary(Of String, String)
            Return mvarHierarchyChangedCaptions
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            If mvarHierarchyChangedCaptions Is Nothing Then mvarHierarchyChangedCaptions = New Dictionary(Of String, String)
            mvarHierarchyChangedCaptions = value
        End Set
    End Property


    '----------------------------------------------

    Private bIsItReplaceNULLwithZeros As Boolean = False
    ''' <summary>
    ''' Public fields that also have properties; writing a field directly skips the getter's Nothing
    ''' check, so reading through the property avoids a null test.
    ''' </summary>
    Public mvarInsertedCellsFormat As New Dictionary(Of String, String)
    Public mvarInsertedCellsContent As New Dictionary(Of String, String)
    Public mvarInsertedRowsList As New Dictionary(Of String, String)
    Public mvarInsertedColsList As New Dictionary(Of String, String)
    ''' <summary>
    ''' Inserted row and column counts and flags are stored separately and are not computed from the
    ''' Count of the inserted lists.
    ''' </summary>
    Private mvarInsertedRowsNumber As Integer = 0
    Private mvarInsertedColsNumber As Integer = 0
    Private mvarDoIHaveInsertedCols As Boolean = False
    Private mvarDoIHaveInsertedRows As Boolean = False

    ''' <summary>
    ''' Read-only, so callers can't swap the collection, but they can still add or remove items on
    ''' the object returned.
    ''' </summary>
    Public ReadOnly Property FilterHeirarchies() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHeirarchies
        Get

            Return mvarFilterHeirarchies
        End Get
    End Property
    ''' <summary>
    ''' The getter creates an empty dictionary when the field is Nothing; the setter assigns without
    ''' a check, so a Nothing stored here is replaced on the next read.
    ''' </summary>
    Public Property CellsFormat() As Dictionary(Of String, String)
        Get

            If mvarCellsFormat Is Nothing Then mvarCellsFormat = New Dictionary(Of String, String)

            Return mvarCellsFormat
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarCellsFormat = value
        End Set
    End Property

    Public Property IsItReplaceNULLwithZeros() As Boolean
        Get
            Return bIsItReplaceNULLwithZeros
        End Get
        Set(ByVal value As Boolean)
            bIsItReplaceNULLwithZeros = value
        End Set
    End Property

    Public Property InsertedCellsFormat() As Dictionary(Of String, String)
        Get
            If mvarInsertedCellsFormat Is Nothing Then mvarInsertedCellsFormat = New Dictionary(Of String, String)
            Return mvarInsertedCellsFormat
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarInsertedCellsFormat = value
        End Set
    End Property

    Public Property InsertedCellsContent() As Dictionary(Of String, String)
        Get
            If mvarInsertedCellsContent Is Nothing Then mvarInsertedCellsContent = New Dictionary(Of String, String)
            Return mvarInsertedCellsContent
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarInsertedCellsContent = value
        End Set
    End Property

    Public Property InsertedRowsList() As Dictionary(Of String, String)
        Get
            If mvarInsertedRowsList Is Nothing Then mvarInsertedRowsList = New Dictionary(Of String, String)
            Return mvarInsertedRowsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarInsertedRowsList = value
        End Set
    End Property

    Public Property InsertedColsList() As Dictionary(Of String, String)
        Get
            If mvarInsertedColsList Is Nothing Then mvarInsertedColsList = New Dictionary(Of String, String)
            Return mvarInsertedColsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarInsertedColsList = value
        End Set
    End Property

    Public Property InsertedRowsNumber() As Integer
        Get
            Return mvarInsertedRowsNumber
        End Get
        Set(ByVal value As Integer)
            mvarInsertedRowsNumber = value
        End Set
    End Property

    Public Property InsertedColsNumber() As Integer
        Get
            Return mvarInsertedColsNumber
        End Get
        Set(ByVal value As Integer)
            mvarInsertedColsNumber = value
        End Set
    End Property


    ''' <summary>
    ''' Hidden rows getter follows the lazy pattern; the setter assigns the caller's dictionary
    ''' directly.
    ''' </summary>
    Public Property HidenRowsList() As Dictionary(Of String, String)
        Get
            If mvarHidenRowsList Is Nothing Then mvarHidenRowsList = New Dictionary(Of String, String)
            Return mvarHidenRowsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarHidenRowsList = value
        End Set
    End Property

    Public Property HidenColsList() As Dictionary(Of String, String)
        Get
            If mvarHidenColsList Is Nothing Then mvarHidenColsList = New Dictionary(Of String, String)
            Return mvarHidenColsList
        End Get
        Set(ByVal value As Dictionary(Of String, String))
            mvarHidenColsList = value
        End Set
    End Property

    ''' <summary>
    ''' The hidden list flags are plain values and aren't changed by adding to or replacing the
    ''' hidden lists.
    ''' </summary>
    Public Property DoWeHaveHidenColsList() As Boolean
        Get
            Return bDoWeHaveHidenColsList
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveHidenColsList = value
        End Set
    End Property
    Public Property DoWeHaveHidenRowsList() As Boolean
        Get
            Return bDoWeHaveHidenRowsList
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveHidenRowsList = value
        End Set
    End Property

    Public Property DoWeHaveRowSortOrder() As Boolean
        Get
            Return bDoWeHaveRowSortOrder
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveRowSortOrder = value
        End Set

    End Property

    ''' <summary>
    ''' The inserted row and column flags are independent of the inserted counts and lists.
    ''' </summary>
    Public Property DoIHaveInsertedRows() As Boolean
        Get
            Return mvarDoIHaveInsertedRows
        End Get
        Set(ByVal value As Boolean)
            mvarDoIHaveInsertedRows = value
        End Set

    End Property
    Public Property DoIHaveInsertedCols() As Boolean
        Get
            Return mvarDoIHaveInsertedCols
        End Get
        Set(ByVal value As Boolean)
            mvarDoIHaveInsertedCols = value
        End Set

    End Property

    Public Property DoWeHaveY_StartFor_Graph() As Boolean
        Get
            Return bDoWeHaveY_StartFor_Graph
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveY_StartFor_Graph = value
        End Set

    End Property
    ''' <summary>
    ''' Stored as given, with no range check; DoWeHaveY_StartFor_Graph is a separate flag.
    ''' </summary>
    Public Property Y_Start_For_Graph() As Double
        Get
            Return bY_Start_For_Graph
        End Get
        Set(ByVal value As Double)
            bY_Start_For_Graph = value
        End Set

    End Property

    Public Property ColapsExpandExtraColumns() As Boolean
        Get
            Return bColapsExpandExtraColumns
        End Get
        Set(ByVal value As Boolean)
            bColapsExpandExtraColumns = value
        End Set

    End Property
    ''' <summary>
    ''' No check on the value, so the -1 start value or any negative number is accepted.
    ''' </summary>
    Public Property RowHeight() As Integer
        Get
            Return mvarRowHeight
        End Get
        Set(ByVal value As Integer)
            mvarRowHeight = value
        End Set

    End Property


    Public Property DoWeHaveRowheight() As Boolean
        Get
            Return bDoWeHaveRowHeight
        End Get
        Set(ByVal value As Boolean)
            bDoWeHaveRowHeight = value
        End Set

    End Property


#Region " Measure Switcher flags and variables"
    ''' <summary>
    ''' Public flag starting False.
    ''' </summary>
    Public bDoWeHaveBars As Boolean = False
#End Region

    Public bColorizeRowsColsFirst As Boolean = False


    Private bDoIHaveColNumbers As Boolean = False
    Private sColNumbersType As String = ""
    ''' <summary>
    ''' Strings starting as the text FALSE, not Booleans, despite the b prefix.
    ''' </summary>
    Private bColumnWrap As String = "FALSE"
    Private bRowWrap As String = "FALSE"

    Private bDoIHaveSwapedAxes As Boolean = False
    Private mvarLockFilter As Boolean = False
    Private mvarMeasurePairSeparatePoints As Boolean = False
    ''' <summary>
    ''' No initializer, so both stay Nothing until assigned; clone copies them only when they are
    ''' set.
    ''' </summary>
    Private mvarColumnHierarchyWidthCollection As Dictionary(Of String, Integer)
    Private mvarRowHierarchyWidthCollection As Dictionary(Of String, Integer)

#Region "Graph Settings 2"
    ''' <summary>
    ''' Line thickness starts at 2 and point size at 5; the label angle has no initializer, so it
    ''' starts at 0.
    ''' </summary>
    Private bdoWeHaveLineThickness As Boolean = False
    Private dLineThickness As Integer = 2
    Private bdoWeHavePointSize As Boolean = False
    Private dPointSize As Integer = 5
    Private bdoWeHaveLabelsAngle As Boolean = False
    Private dLabels_angle As Integer

    ''' <summary>
    ''' Reference line flags start False and all four values start at 0.
    ''' </summary>
    Private bDoWeHave_Reference_Line_Graph_Low As Boolean = False
    Private bDoWeHave_Reference_Line_Graph_Mid As Boolean = False
    Private bDoWeHave_Reference_Line_Graph_High As Boolean = False
    Private dReference_Line_Graph_Value_Low As Double = 0
    Private dReference_Line_Graph_Value_High As Double = 0
    Private dReference_Line_Graph_Value_Mid_Low As Double = 0
    Private dReference_Line_Graph_Value_Mid_High As Double = 0
#End Region

    ''' <summary>
    ''' Declared without initializers, so these Booleans start False and the splitter position
    ''' starts at 0.
    ''' </summary>
    Private bScatterGraph As Boolean

    Private bStDev As Boolean

    Private bDoWeHave3DsplitterPosition As Boolean
    Private iGraph3DSplitterPosition As Integer

    Private bGraph3D As Boolean

    Private bWatterFalls As Boolean
    Private bDoIHaveMergedRowsMode As Boolean

    Private bPareto As Boolean

    Private bMeasureAsLabel As Boolean
    Private bDoWeHaveMeasureAsLabelFormat As Boolean = False
    ''' <summary>
    ''' Label format string starts empty, with a separate flag starting False.
    ''' </summary>
    Private sMeasureAsLabelFormat As String = ""

    Private bDoNotSortMeasuresMiniGraph As Boolean = False

    Private QueryStaticReportPanelItemComments As String = ""
    ''' <summary>
    ''' No initializer, so it is Nothing at construction, unlike the empty string of the field above
    ''' it.
    ''' </summary>
    Private QueryMeasureInfo As String

    ''' <summary>
    ''' Nothing here means the zero value of GridResultsModeEnum.
    ''' </summary>
    Private ModePrevious As GridResultsModeEnum = Nothing

    Private bDoIHaveSubtotalsGrouping As Boolean
    ''' <summary>
    ''' The grouping and column-type numbers start at -1 rather than 0, so they differ from any
    ''' non-negative index.
    ''' </summary>
    Private iSubtotalsGroupingColumn As Integer = -1
    Private sSubtotalsGroupingColumn As String = ""

    Private bDoIHaveSubtotalsColumnsType As Boolean
    Private iSubtotalsColumnsTypeNumber As Integer = -1

    ''' <summary>
    ''' Microsoft.VisualBasic.Collection objects, which are one-based; clone does not replace them,
    ''' so items added through a clone land in the source's collections too.
    ''' </summary>
    Public SubTotalsColTypes As New Microsoft.VisualBasic.Collection
    Private SubTotalsColMembers As New Microsoft.VisualBasic.Collection


    ''' <summary>
    ''' Range settings start with a count of 0, empty strings, vertical direction and four lists
    ''' that are Nothing until assigned.
    ''' </summary>
    Public DoIHaveRanges As Boolean = False
    Public RangeNumber As Integer = 0
    Public RangeMeasure As String = ""
    Public RangeDescription As String = ""
    Public RangeDirection As Boolean = False 'false==vertical; true == horizontal
    Public RangeMinimum As List(Of Double)
    Public RangeMaximum As List(Of Double)
    Public RangeForeColor As List(Of System.Drawing.Color)
    Public RangeBackColor As List(Of System.Drawing.Color)


    ''' <summary>
    ''' Public reset flags starting False.
    ''' </summary>
    Public bBlanksRowNeedReset As Boolean = False
    Public bBlanksColumnNeedReset As Boolean = False
    Public bHeadersNeedReset As Boolean = False


    ''' <summary>
    ''' Replacement strings of two spaces; ReplacementR and ReplacementC hold a carriage return and
    ''' line feed pair.
    ''' </summary>
    Private ReplacementStringColumn As String = "  "
    Private ReplacementStringRow As String = "  "
    Private ReplacementR As String = vbCr & vbLf
    Private ReplacementC As String = vbCr & vbLf
    Private bReplacementTour As Boolean = False

    ''' <summary>
    ''' Computed once as mvarFixedColumnCount + 1 when the field initializer runs; later changes to
    ''' the fixed count do not update it. Row start and step both begin at 2.
    ''' </summary>
    Private StripesHierarchyStart As Integer = mvarFixedColumnCount + 1
    Private StripesRowStart As Integer = 2
    Private StripesStep As Integer = 2

    ''' <summary>
    ''' Same one-time computation from mvarFixedRowCount + 1 for columns, with start and step at 2.
    ''' </summary>
    Private StripesHierarchyStart_Col As Integer = mvarFixedRowCount + 1
    Private StripesColStart As Integer = 2
    Private StripesStep_Col As Integer = 2

    Private bDidWeHaveStripesRow As Boolean = False
    Private bDidWeHaveStripesCol As Boolean = False

    ''' <summary>
    ''' Public autosize skip flags start False; the private thresholds are 150 for columns and 1000
    ''' for rows.
    ''' </summary>
    Public bAutosizeRowForceSkip As Boolean = False
    Public bAutosizeColForceSkip As Boolean = False
    Private iAutoSizeColTreshold As Integer = 150
    Private iAutoSizeRowTreshold As Integer = 1000

    ''' <summary>
    ''' Row and column merging both default to True.
    ''' </summary>
    Public bMergeRows As Boolean = True
    Public bMergeColumns As Boolean = True


    ''' <summary>
    ''' Last sorted column starts at -1 and the sort mode at NoSort.
    ''' </summary>
    Private mvarLastSortedCol As Integer = -1
    Private mvarSortMode As SortModeEnum = SortModeEnum.NoSort

    Private MeasuresInColumn As Integer = 0

    ''' <summary>
    ''' The first-pass flag and both bool fields start True, and both original fast counts start at
    ''' 0.
    ''' </summary>
    Private bIsItFirstPass As Boolean = True
    Private mvarFixedRowsFast_original As Int32 = 0
    Private FRFbool As Boolean = True
    Private mvarFixedColsFast_original As Int32 = 0
    Private FCFbool As Boolean = True

    ''' <summary>
    ''' Two Int32 counters starting at 0.
    ''' </summary>
    Private BrojFiksnihRedova As Int32 = 0
    Private BrojFiksnihKolona As Int32 = 0

    ''' <summary>
    ''' A field rather than a Const, so code in the class can change it at run time; it starts at 6.
    ''' </summary>
    Private RowHeightConstant As Integer = 6

End Class
End Namespace
