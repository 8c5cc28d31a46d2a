' Builds table-style results for MDX queries against a selected cube and holds the table's layout
' and styling state. Each constructor hands the cube and MDX text to the base result, records the
' original text, and parses it into this object while timing the parse. It then stores the cube
' and resets the per-table counters. Clone rebuilds a fresh result from the cube kept here and
' either new MDX or the stored SourceMdx. Most dictionary and list properties create an empty
' collection when read while their field is Nothing, and CleanupALL empties two collections before
' the base cleanup runs.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Cube

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

        ''' <summary>
        ''' Builds a result from MDX alone, in a fixed order: base setup, grid mode, timed parse,
        ''' cube, then counter resets. SourceMdx is filled last, only if IsInternalExecution is
        ''' False once parsing has run.
        ''' </summary>
        Public Sub New(ByRef MySelectedCube As Server.Cube, ByVal MyMdxCommand As String, Optional ByVal MyIsInternalQuery As Boolean = False)
            MyBase.New(MySelectedCube, MyMdxCommand)
            ' A new result starts as neither a pivot nor a mixed table (its own flags); the table
            ' source sets them afterwards from the designer or the query's style.
            MyBase.IsPivotTable = mvarIsPivotTable
            MyBase.IsMixedTable = mvarIsMixedTable
            ' Every new table result starts in regular grid mode, whatever the MDX contains.
            mvarResultsMode = GridResultsModeEnum.RegularGrid

            'keep track of how long does parse takes
            mvarQueryParseTime = Now.Ticks
            ' The text is kept before parsing, so OrginalMdx holds the command exactly as passed
            ' in.
            OrginalMdx = MyMdxCommand
            ' The parser receives this object as a QueryResult and fills it, so it runs only after
            ' the base constructor has set up the cube and command.
            CommonRoutines.ParseMdxCommand(MyMdxCommand, CType(Me, QueryResult), MyIsInternalQuery)

            ' The tick difference divided by 10,000,000 gives seconds; for example, a parse of
            ' 25,000,000 ticks gives 2.5 before it is stored in the field's type.
            mvarQueryParseTime = (Now.Ticks - mvarQueryParseTime) / 10000000

            ' The cube is kept here so Clone can build new results against the same cube.
            mvarSelectedCube = MySelectedCube

            ' Row and column totals start at zero and the last measure name starts empty for each
            ' new result.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            mvarLastMeasureName = ""
            mvarIsRankCalculated = False

            ' Header lengths start at zero.
            mvarTableRowHeaderLength = 0
            mvarTableColumnHeaderLength = 0

            ' When this branch is skipped, SourceMdx keeps whatever value it already has, and
            ' Clone with no MDX rebuilds from that value.
            If IsInternalExecution = False Then
                SourceMdx = OrginalMdx
            End If
        End Sub

        ''' <summary>
        ''' Same sequence as the first constructor, except that the row and column hierarchies go to
        ''' the base constructor. This overload does not copy the pivot and mixed flags to the base,
        ''' so a change to either constructor's steps may need to be made in the other as well.
        ''' </summary>
        Public Sub New(ByRef MySelectedCube As Server.Cube, ByVal MyMdxCommand As String, ByVal RowQueryHierarchies As CPQueryHierarchies, ByVal ColumnQueryHierarchies As CPQueryHierarchies, Optional ByVal MyIsInternalQuery As Boolean = False)
            MyBase.New(MySelectedCube, MyMdxCommand, RowQueryHierarchies, ColumnQueryHierarchies)
            mvarResultsMode = GridResultsModeEnum.RegularGrid

            'keep track of how long does parse takes
            mvarQueryParseTime = Now.Ticks

            OrginalMdx = MyMdxCommand

            CommonRoutines.ParseMdxCommand(MyMdxCommand, CType(Me, QueryResult), MyIsInternalQuery)

            mvarQueryParseTime = (Now.Ticks - mvarQueryParseTime) / 10000000

            mvarSelectedCube = MySelectedCube

            mvarSumRowCount = 0
            mvarSumColumnCount = 0

            mvarLastMeasureName = ""
            mvarIsRankCalculated = False

            mvarTableRowHeaderLength = 0
            mvarTableColumnHeaderLength = 0

            If IsInternalExecution = False Then
                SourceMdx = OrginalMdx
            End If
        End Sub

        ''' <summary>
        ''' Passing an empty string means the clone is built from SourceMdx rather than new text.
        ''' For example, Clone() parses SourceMdx again and copies the default measure, while
        ''' Clone(newMdx, False) parses newMdx and leaves the clone's default measure as its own
        ''' constructor set it.
        ''' </summary>
        Friend Function Clone(Optional ByVal MyMdxCommand As String = "", Optional ByVal MyIncludeDefaultMeasure As Boolean = True) As QueryTableResult

            If MyMdxCommand <> "" Then
                ' The clone uses the first constructor, so no hierarchies are passed and
                ' MyIsInternalQuery takes its default of False. None of the styling or collection
                ' properties below are copied.
                Clone = New QueryTableResult(mvarSelectedCube, MyMdxCommand)
            Else
                Clone = New QueryTableResult(mvarSelectedCube, SourceMdx)
            End If

            If MyIncludeDefaultMeasure Then
                ' Only the default measure is carried over; every other setting comes from parsing
                ' the MDX again.
                Clone.mvarDefaultQueryMeasure = mvarDefaultQueryMeasure
            End If

        End Function


#Region "FontAndColorThemes Extension"

        ''' <summary>
        ''' Maps a string key to an integer for rows and columns merged by hand. Reading the
        ''' property while the field is Nothing replaces it with an empty dictionary, so callers can
        ''' add to the result directly.
        ''' </summary>
        Protected Friend mvarMG_ManualRowsColumnToMergeCollection As New Dictionary(Of String, Integer)
        Public Property MG_ManualRowsColumnToMergeCollection() As Dictionary(Of String, Integer)
            Get
                If mvarMG_ManualRowsColumnToMergeCollection Is Nothing Then
                    mvarMG_ManualRowsColumnToMergeCollection = New Dictionary(Of String, Integer)
                End If
                Return mvarMG_ManualRowsColumnToMergeCollection
            End Get
            Set(ByVal Value As Dictionary(Of String, Integer))
                ' The field is overwritten by Value right after this check. Assigning Nothing
                ' therefore leaves the field Nothing until the next read creates an empty
                ' dictionary.
                If mvarMG_ManualRowsColumnToMergeCollection Is Nothing Then
                    mvarMG_ManualRowsColumnToMergeCollection = New Dictionary(Of String, Integer)
                End If
                mvarMG_ManualRowsColumnToMergeCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' Ordered list of operation strings for the table, with the same create-on-read behaviour
        ''' as the merge collection.
        ''' </summary>
        Protected Friend mvarTableOperationsList As New List(Of String)
        Public Property TableOperationsList() As List(Of String)
            Get
                If mvarTableOperationsList Is Nothing Then
                    mvarTableOperationsList = New List(Of String)
                End If
                Return mvarTableOperationsList
            End Get
            Set(ByVal Value As List(Of String))
                If mvarTableOperationsList Is Nothing Then
                    mvarTableOperationsList = New List(Of String)
                End If
                mvarTableOperationsList = Value
            End Set
        End Property

        ''' <summary>
        ''' The Excel path and the file and sheet names to replace default to empty strings and are
        ''' plain stored values, with no checks when set.
        ''' </summary>
        Protected Friend mvarExcelFilePathToLoad As String = ""
        Public Property ExcelFilePathToLoad() As String
            Get
                Return mvarExcelFilePathToLoad
            End Get
            Set(ByVal value As String)
                mvarExcelFilePathToLoad = value
            End Set
        End Property

        Protected Friend mvarExcelFileNameToReplace As String = ""
        Public Property ExcelFileNameToReplace() As String
            Get
                Return mvarExcelFileNameToReplace
            End Get
            Set(ByVal value As String)
                mvarExcelFileNameToReplace = value
            End Set
        End Property

        Protected Friend mvarExcelSheetNameToReplace As String = ""
        Public Property ExcelSheetNameToReplace() As String
            Get
                Return mvarExcelSheetNameToReplace
            End Get
            Set(ByVal value As String)
                mvarExcelSheetNameToReplace = value
            End Set
        End Property

        ''' <summary>
        ''' Plain flag stored next to the Excel replacement values; nothing in this class sets it
        ''' from them.
        ''' </summary>
        Protected Friend mvarDoWehaveExcelSheetHasToReplaceSaveData As Boolean = False
        Public Property DoWehaveExcelSheetHasToreplaceSaveData() As Boolean
            Get
                Return mvarDoWehaveExcelSheetHasToReplaceSaveData
            End Get
            Set(ByVal value As Boolean)
                mvarDoWehaveExcelSheetHasToReplaceSaveData = value
            End Set
        End Property

        ''' <summary>
        ''' This flag is kept apart from HierarchyStyleCollection, so filling the dictionary does
        ''' not set it, and setting it does not add entries.
        ''' </summary>
        Protected Friend mvarDoWeHaveHierarchyStyleCollection As Boolean = False
        Public Property DoWeHaveHierarchyStyleCollection() As Boolean
            Get
                Return mvarDoWeHaveHierarchyStyleCollection
            End Get
            Set(ByVal value As Boolean)
                mvarDoWeHaveHierarchyStyleCollection = value
            End Set
        End Property

        ''' <summary>
        ''' Maps a string key to a style string, with the same create-on-read behaviour as the other
        ''' dictionaries.
        ''' </summary>
        Protected Friend mvarHierarchyStyleCollection As New Dictionary(Of String, String)
        Public Property HierarchyStyleCollection() As Dictionary(Of String, String)
            Get
                If mvarHierarchyStyleCollection Is Nothing Then
                    mvarHierarchyStyleCollection = New Dictionary(Of String, String)
                End If
                Return mvarHierarchyStyleCollection
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarHierarchyStyleCollection Is Nothing Then
                    mvarHierarchyStyleCollection = New Dictionary(Of String, String)
                End If
                mvarHierarchyStyleCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' The table image style is held in three separate values: this flag, an image name, and a
        ''' bitmap.
        ''' </summary>
        Protected Friend mvarStilSaSlikom_Tablica As Boolean = False
        Public Property IsItStilSaSlikom_Tablica() As Boolean
            Get
                Return mvarStilSaSlikom_Tablica
            End Get
            Set(ByVal value As Boolean)
                mvarStilSaSlikom_Tablica = value
            End Set
        End Property

        Protected Friend mvarStilSaSlikom_NazivSlike_Tablica As String = ""
        Public Property StilSaSlikom_NazivSlike_Tablica() As String
            Get
                Return mvarStilSaSlikom_NazivSlike_Tablica
            End Get
            Set(ByVal value As String)
                mvarStilSaSlikom_NazivSlike_Tablica = value
            End Set
        End Property

        ''' <summary>
        ''' Unlike the collections, the bitmap is never created on read and stays Nothing until it
        ''' is set.
        ''' </summary>
        Protected Friend mvarStilSaSlikom_Slika_Tablica As System.Drawing.Bitmap
        Public Property StilSaSlikom_Slika_Tablica() As System.Drawing.Bitmap
            Get
                Return mvarStilSaSlikom_Slika_Tablica
            End Get
            Set(ByVal value As System.Drawing.Bitmap)
                mvarStilSaSlikom_Slika_Tablica = value
            End Set
        End Property

        ''' <summary>
        ''' The chart image style mirrors the table one, with its own flag, name and bitmap, and the
        ''' two sets are independent.
        ''' </summary>
        Protected Friend mvarStilSaSlikom_Graf As Boolean = False
        Public Property IsItStilSaSlikom_Graf() As Boolean
            Get
                Return mvarStilSaSlikom_Graf
            End Get
            Set(ByVal value As Boolean)
                mvarStilSaSlikom_Graf = value
            End Set
        End Property

        Protected Friend mvarStilSaSlikom_NazivSlike_Graf As String = ""
        Public Property StilSaSlikom_NazivSlike_Graf() As String
            Get
                Return mvarStilSaSlikom_NazivSlike_Graf
            End Get
            Set(ByVal value As String)
                mvarStilSaSlikom_NazivSlike_Graf = value
            End Set
        End Property

        Protected Friend mvarStilSaSlikom_Slika_Graf As System.Drawing.Bitmap
        Public Property StilSaSlikom_Slika_Graf() As System.Drawing.Bitmap
            Get
                Return mvarStilSaSlikom_Slika_Graf
            End Get
            Set(ByVal value As System.Drawing.Bitmap)
                mvarStilSaSlikom_Slika_Graf = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes bDoWeHaveHidenColsList directly, with no other logic.
        ''' </summary>
        Public Property DoWeHaveHidenColsList() As Boolean
            Get
                Return bDoWeHaveHidenColsList
            End Get
            Set(ByVal value As Boolean)
                bDoWeHaveHidenColsList = value
            End Set
        End Property

        ''' <summary>
        ''' Reads and writes bDoWeHaveHidenRowsList directly, with no other logic.
        ''' </summary>
        Public Property DoWeHaveHidenRowsList() As Boolean
            Get
                Return bDoWeHaveHidenRowsList
            End Get
            Set(ByVal value As Boolean)
                bDoWeHaveHidenRowsList = value
            End Set
        End Property

        ''' <summary>
        ''' Getter and setter follow the same pattern as the collections above: an empty dictionary
        ''' is created on read, and Nothing can be assigned.
        ''' </summary>
        Public Property UserGroupsCollection() As Dictionary(Of String, String)
            Get
                If mvarUserGroupsCollection Is Nothing Then
                    mvarUserGroupsCollection = New Dictionary(Of String, String)
                End If
                Return mvarUserGroupsCollection
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarUserGroupsCollection Is Nothing Then
                    mvarUserGroupsCollection = New Dictionary(Of String, String)
                End If
                mvarUserGroupsCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' Kept as its own dictionary beside ColumnCollection, so changes made through one property
        ''' do not appear in the other.
        ''' </summary>
        Public Property ColumnOriginalCollection() As Dictionary(Of String, String)
            Get
                If mvarColumnOriginalCollection Is Nothing Then
                    mvarColumnOriginalCollection = New Dictionary(Of String, String)
                End If
                Return mvarColumnOriginalCollection
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarColumnOriginalCollection Is Nothing Then
                    mvarColumnOriginalCollection = New Dictionary(Of String, String)
                End If
                mvarColumnOriginalCollection = Value
            End Set
        End Property

        Public Property ColumnCollection() As Dictionary(Of String, String)
            Get
                If mvarColumnCollection Is Nothing Then
                    mvarColumnCollection = New Dictionary(Of String, String)
                End If
                Return mvarColumnCollection
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarColumnCollection Is Nothing Then
                    mvarColumnCollection = New Dictionary(Of String, String)
                End If
                mvarColumnCollection = Value
            End Set
        End Property

        ''' <summary>
        ''' Flag for changed captions, kept apart from the HierarchyChangedCaptions dictionary and
        ''' not updated when that dictionary changes.
        ''' </summary>
        Protected Friend bDoIHierarchyChangedCaption As Boolean = False
        Public Property DoIHierarchyChangedCaption() As Boolean
            Get
                Return bDoIHierarchyChangedCaption
            End Get
            Set(ByVal value As Boolean)
                bDoIHierarchyChangedCaption = value
            End Set
        End Property

        Public Property HierarchyChangedCaptions() As Dictionary(Of String, String)
            Get
                If mvarHierarchyChangedCaptions Is Nothing Then
                    mvarHierarchyChangedCaptions = New Dictionary(Of String, String)
                End If
                Return mvarHierarchyChangedCaptions
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarHierarchyChangedCaptions Is Nothing Then
                    mvarHierarchyChangedCaptions = New Dictionary(Of String, String)
                End If
                mvarHierarchyChangedCaptions = Value
            End Set
        End Property

        ''' <summary>
        ''' CellsFormat and InsertedCellsFormat are separate dictionaries, so format entries must be
        ''' added to the one the reader expects.
        ''' </summary>
        Public Property CellsFormat() As Dictionary(Of String, String)
            Get
                If mvarCellsFormat Is Nothing Then
                    mvarCellsFormat = New Dictionary(Of String, String)
                End If
                Return mvarCellsFormat
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarCellsFormat Is Nothing Then
                    mvarCellsFormat = New Dictionary(Of String, String)
                End If
                mvarCellsFormat = Value
            End Set
        End Property

        Protected Friend mvarInsertedCellsFormat As New Dictionary(Of String, String)
        Public Property InsertedCellsFormat() As Dictionary(Of String, String)
            Get
                If mvarInsertedCellsFormat Is Nothing Then
                    mvarInsertedCellsFormat = New Dictionary(Of String, String)
                End If
                Return mvarInsertedCellsFormat
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarInsertedCellsFormat Is Nothing Then
                    mvarInsertedCellsFormat = New Dictionary(Of String, String)
                End If
                mvarInsertedCellsFormat = Value
            End Set
        End Property

        ''' <summary>
        ''' Holds string content keyed by string for inserted cells, beside InsertedCellsFormat,
        ''' with the same create-on-read behaviour.
        ''' </summary>
        Protected Friend mvarInsertedCellsContent As New Dictionary(Of String, String)
        Public Property InsertedCellsContent() As Dictionary(Of String, String)
            Get
                If mvarInsertedCellsContent Is Nothing Then
                    mvarInsertedCellsContent = New Dictionary(Of String, String)
                End If
                Return mvarInsertedCellsContent
            End Get
            Set(ByVal Value As Dictionary(Of String, String))
                If mvarInsertedCellsContent Is Nothing Then
                    mvarInsertedCellsContent = New Dictionary(Of String, String)
                End If
                mvarInsertedCellsContent = Value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Each collection is emptied and then released, and the base cleanup runs last. A field
        ''' that is already Nothing is skipped, so calling this twice does not throw here.
        ''' </summary>
        Public Overrides Sub CleanupALL() Implements ITableResult.CleanupALL
            If Not mvarQueryGraph2DAllMembers Is Nothing Then
                ' Clearing before releasing also empties the collection for any other holder of
                ' the same reference.
                mvarQueryGraph2DAllMembers.Clear()
                mvarQueryGraph2DAllMembers = Nothing
            End If

            If Not mvarQueryWithMembers Is Nothing Then
                mvarQueryWithMembers.Clear()
                mvarQueryWithMembers = Nothing
            End If

            MyBase.CleanupALL()
        End Sub
    End Class
End Namespace
