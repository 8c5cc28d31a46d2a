' Keeps the clauses, measures and grid state of one MDX query result. Clause setters normalise the
' text they are given, and RemoveExtraBlanks compacts whitespace outside bracketed names.
' Assigning CellSet drives the main flow: it records the cell set, finds its measures and resolves
' their format strings and descriptions from the selected cube, then hands this object to the
' filter, hierarchy, dimension and WITH-member extraction routines in that order. DisplayMode and
' SetFastMode dispose the current cell array, rebuild grid info for the new mode and record how
' long that took. WithMemberClauses parses WithClause on demand and caches the result.
Imports Microsoft.AnalysisServices.AdomdClient

Partial Public Class QueryResult
    Inherits BaseObject
    Implements IDisposable
    Implements IQueryMeasures

    ''' <summary>
    ''' Compacts whitespace outside bracketed names, while text inside [ ] is copied as is. Example:
    ''' "Sum ( [A] . [B] )" becomes "Sum([A].[B] )", because blanks before "(", after "(", between
    ''' "]" and "." and between "." and "[" are dropped, but the blank between "]" and ")" has no
    ''' rule and stays.
    ''' </summary>
    Public Function RemoveExtraBlanks(ByVal mySelectString As String) As String
        Dim myChar As Char
        Dim inBrackets As Boolean
        Dim result As String
        Dim nextChar As Char
        Dim firstPass As Boolean
        Dim prevChar As Char
        ' Needs at least one non-blank character, since the first character is read below without
        ' a length check.
        Dim workString As String = mySelectString.Trim()
        ' The scan works on the text as DoubleSquareBrackets_Remove returns it, and the matching
        ' BringBack call at the end restores it, so the bracket tracking is done between the two.
        workString = DoubleSquareBrackets_Remove(workString)
        result = ""
        firstPass = True
        inBrackets = False
        Dim i As Integer
        ' The first character is copied before the loop and is never tested, so a leading "[" has
        ' to open the bracket state here.
        If workString(0) = "[" Then inBrackets = True
        result = workString(0)
        ' Only interior characters are examined, so each has both a previous and a next character;
        ' the last one is appended unchanged after the loop.
        For i = 1 To workString.Length - 2
            myChar = workString(i)
            prevChar = workString(i - 1)
            nextChar = workString(i + 1)
            ' Inside a bracketed name every character, blanks included, is kept until the closing
            ' "]".
            If inBrackets AndAlso myChar <> "]" Then
                result &= myChar
            ElseIf myChar = "[" Then
                inBrackets = True
                result &= myChar
            ElseIf myChar = "]" Then
                inBrackets = False
                result &= myChar
            ElseIf myChar = " " Then
                ' An empty branch drops the blank. A blank is dropped after another blank, after
                ' "(", "{", a line feed or a tab, before "(" or "{", and inside ". [" or "] ."
                ' joins; any other blank is kept.
                If prevChar = " " Then
                ElseIf myChar = " " AndAlso prevChar = "(" Then
                ElseIf myChar = " " AndAlso prevChar = "{" Then
                ElseIf myChar = " " AndAlso prevChar = vbLf Then
                ElseIf myChar = " " AndAlso prevChar = vbTab Then
                ElseIf myChar = " " AndAlso nextChar = "(" Then
                ElseIf myChar = " " AndAlso nextChar = "{" Then
                ElseIf myChar = " " AndAlso nextChar = "[" AndAlso prevChar = "." Then
                ElseIf myChar = " " AndAlso nextChar = "." AndAlso prevChar = "]" Then
                Else
                    result &= myChar
                End If
            Else
                result &= myChar
            End If
        Next
        ' A one-character string already went into result before the loop, so the last character
        ' is added only when it differs from the first.
        If workString.Length > 1 Then result &= workString(workString.Length - 1)
        result = DoubleSquareBrackets_BringBack(result)
        Return result
    End Function

    ''' <summary>
    ''' Reduces the given text to a plain cube name unless it is a full subselect. Example:
    ''' "[Adventure Works]" is stored as "Adventure Works", while "(SELECT ... FROM [X])" is stored
    ''' verbatim.
    ''' </summary>
    Public Overridable Property FromClause() As String
        Get
            Return mvarFromClause
        End Get
        Set(ByVal value As String)
            Dim myChar As Char
            Dim workString As String = value
            workString = DoubleSquareBrackets_Remove(workString)
            Dim endPos As Integer
            Dim foundEnd As Boolean
            Dim startPos As Integer
            Dim searchStart As Boolean = True
            foundEnd = True
            startPos = 0
            endPos = 0
            Dim i As Integer
            ' The test ignores case; text holding both keywords is treated as a subselect and none
            ' of the trimming below is applied.
            If workString.ToUpper().Contains("FROM") AndAlso workString.ToUpper().Contains("SELECT") Then
                mvarFromClause = value
            Else
                ' Finds the first "[" and the first "]" after it; the loop stops at that "]".
                For i = 0 To workString.Length - 1
                    myChar = workString(i)
                    If searchStart Then
                        If myChar = "[" Then
                            searchStart = False
                            startPos = i
                        End If
                    Else
                        If myChar = "]" Then
                            foundEnd = True
                            endPos = i
                            Exit For
                        End If
                    End If
                Next
                ' Both positions start at zero, so when no "]" follows a "[" nothing is narrowed
                ' and value keeps the whole input. When a span is found, value becomes that span
                ' with its brackets.
                If startPos <> endPos AndAlso startPos < endPos Then
                    ' A failed Substring is ignored, leaving value as it was.
                    Try
                        workString = workString.Substring(startPos, endPos - startPos + 1)
                        value = workString
                    Catch ex As Exception
                    End Try
                End If
                ' Line breaks in any form become single spaces, and the text is trimmed before and
                ' after.
                value = DoubleSquareBrackets_BringBack(value)
                value = value.Trim()
                value = Replace(value, vbCrLf, " ")
                value = Replace(value, vbCr, " ")
                value = Replace(value, vbLf, " ")
                value = value.Trim()
                ' InStr is one-based, so a result of 1 means the text starts with "(" and is kept
                ' with its brackets.
                If InStr(value, "(") = 1 Then
                    mvarFromClause = value
                Else
                    ' Every square bracket is removed, not just the outer pair. An empty value
                    ' also ends up here and is stored as an empty string.
                    value = Replace(value, "[", "")
                    value = Replace(value, "]", "")
                    value = value.Trim()
                    mvarFromClause = value
                End If
            End If
        End Set
    End Property

    ''' <summary>
    ''' Stores the clause after removing surrounding whitespace and leading line-break and tab
    ''' tokens.
    ''' </summary>
    Public Overridable Property CellPropertiesClause() As String
        Get
            Return mvarCellPropertiesClause
        End Get
        Set(ByVal value As String)
            mvarCellPropertiesClause = value
            ' String.Trim removes all leading and trailing whitespace, including CR, LF and tabs,
            ' before the StripLeadingTokens passes run.
            mvarCellPropertiesClause = mvarCellPropertiesClause.Trim()
            ' CRLF is passed before CR and LF so the pair can be removed as a unit; CR is passed
            ' again after LF, then tab.
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCrLf)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCr)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbLf)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCr)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbTab)
            mvarCellPropertiesClause = mvarCellPropertiesClause.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Same normalisation as CellPropertiesClause, but with the Visual Basic Trim function.
    ''' </summary>
    Public Overridable Property WhereClause() As String
        Get
            Return mvarWhereClause
        End Get
        Set(ByVal value As String)
            mvarWhereClause = value
            ' Trim from Microsoft.VisualBasic removes only spaces, so leading line breaks and tabs
            ' are left for the StripLeadingTokens calls that follow.
            mvarWhereClause = Trim(mvarWhereClause)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCrLf)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCr)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbLf)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCr)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbTab)
            mvarWhereClause = Trim(mvarWhereClause)
        End Set
    End Property

    Public Overridable Property MeasureNotSpecified() As Boolean
        Get
            Return mvarMeasureNotSpecified
        End Get
        Set(ByVal value As Boolean)
            mvarMeasureNotSpecified = value
        End Set
    End Property

    Public Overridable Property MeasureInFilter() As Boolean
        Get
            Return mvarMeasureInFilter
        End Get
        Set(ByVal value As Boolean)
            mvarMeasureInFilter = value
        End Set
    End Property

    Public Overridable ReadOnly Property QueryAxisObjects() As QueryAxisObjects
        Get
            Return mvarQueryAxisObjects
        End Get
    End Property

    Public Overridable ReadOnly Property QueryMeasures() As QueryMeasures
        Get
            Return mvarQueryMeasures
        End Get
    End Property

    ''' <summary>
    ''' The CellSet setter adds this measure to QueryMeasures when the cell set yields no measures.
    ''' </summary>
    Public Overridable Property DefaultQueryMeasure() As QueryMeasure
        Get
            Return mvarDefaultQueryMeasure
        End Get
        Set(ByVal value As QueryMeasure)
            mvarDefaultQueryMeasure = value
        End Set
    End Property

    ''' <summary>
    ''' Example: with three axis objects where only the second has AxisWithMeasures set, the result
    ''' is 1.
    ''' </summary>
    Public Overridable ReadOnly Property MeasuresAxisPosition() As Integer
        Get
            Dim i As Integer
            For i = 0 To mvarQueryAxisObjects.Count - 1
                If mvarQueryAxisObjects(i).AxisWithMeasures Then Return i
            Next
            ' No flagged axis also gives 0, which a caller cannot tell apart from measures on the
            ' first axis.
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Returns the cube only while its database connection is usable, with an exception for names
    ''' starting with "*".
    ''' </summary>
    Public Overridable ReadOnly Property SelectedCube() As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Cube
        Get
            ' This check runs first, so a cube whose database has no connection object gives
            ' Nothing even when its name starts with "*".
            If mvarSelectedCube.Database.ActiveConnection Is Nothing Then
                Return Nothing
            ElseIf mvarSelectedCube.Name.StartsWith("*") Then
                Return mvarSelectedCube
            ElseIf mvarSelectedCube.Database.ActiveConnection.State <> ConnectionState.Open Then
                Return Nothing
            Else
                Return mvarSelectedCube
            End If
        End Get
    End Property

    ''' <summary>
    ''' Assigning a cell set fills this object from it; assigning Nothing calls CleanupALL instead.
    ''' The selected cube must already be set, because the setter reads its server type and
    ''' measures.
    ''' </summary>
    Public Overridable Property CellSet() As CellSet
        Get
            Return mvarCellSet
        End Get
        Set(ByVal value As CellSet)
            Dim rowStrings As QueryStrings
            Dim columnStrings As QueryStrings
            Dim myQueryMeasure As QueryMeasure
            Dim foundMeasures As QueryMeasures
            Dim formatParts As String()
            Dim formatFound As Boolean
            Dim measureString As String
            Dim stringIndex As Integer
            Dim adomdMeasure As Microsoft.AnalysisServices.AdomdClient.Measure
            Dim measureKey As String
            Dim serverMeasure As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
            If value Is Nothing Then
                CleanupALL()
            Else
                If Not value Is Nothing Then
                    foundMeasures = Nothing
                    mvarCellSet = value
                    ' A second axis is passed only when the cell set has one; the filter axis is
                    ' passed in both cases.
                    If mvarCellSet.Axes.Count > 1 Then
                        foundMeasures = CommonRoutines.FindMeasureNames(mvarCellSet.Axes(0), mvarCellSet.Axes(1), mvarCellSet.FilterAxis, Me)
                    Else
                        foundMeasures = CommonRoutines.FindMeasureNames(mvarCellSet.Axes(0), Nothing, mvarCellSet.FilterAxis, Me)
                    End If
                    ' Every found measure is added to QueryMeasures, matched or not. The
                    ' collection is not cleared here, so the additions go after whatever it
                    ' already holds.
                    If foundMeasures.Count > 0 Then
                        For Each myQueryMeasure In foundMeasures
                            myQueryMeasure.MeasureCellCount = 0
                            ' The four server types listed here take format strings and
                            ' descriptions through ADOMD; any other type uses the cube's own
                            ' Measures collection.
                            If mvarSelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2005 Or mvarSelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2008 Or mvarSelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2012 Or mvarSelectedCube.ServerType = GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2014 Then
                                measureString = ""
                                formatParts = Nothing
                                formatFound = False
                                ' Each entry in MjereStringovi is a measure name followed by " ||
                                ' " and a format string. Example: "[Measures].[Sales] || #,##0"
                                ' gives FormatString "#,##0".
                                If mvarSelectedCube.MjereStringovi IsNot Nothing AndAlso mvarSelectedCube.MjereStringovi.StringsCount() > 0 Then
                                    For stringIndex = 0 To mvarSelectedCube.MjereStringovi.StringsCount() - 1
                                        measureString = mvarSelectedCube.MjereStringovi(stringIndex)
                                        ' The first entry whose text starts with the measure name
                                        ' decides the format string, and the search stops at that
                                        ' entry.
                                        If measureString.StartsWith(myQueryMeasure.MeasureName) Then
                                            formatParts = Split(measureString, " || ")
                                            ' When the entry has no part after " || ", or that
                                            ' part is empty, the format is taken from the cube by
                                            ' unique name instead.
                                            If formatParts.Length > 1 AndAlso Not String.IsNullOrEmpty(formatParts(1)) Then
                                                myQueryMeasure.FormatString = formatParts(1)
                                                formatFound = True
                                                Exit For
                                            End If
                                            myQueryMeasure.FormatString = mvarSelectedCube.MeasureFormatFromUniqueName_CellSetStart(myQueryMeasure.MeasureName, "")
                                            formatFound = True
                                            Exit For
                                        End If
                                    Next
                                    ' When no entry matches, the format also falls back to the
                                    ' cube lookup by unique name.
                                    If Not formatFound Then myQueryMeasure.FormatString = mvarSelectedCube.MeasureFormatFromUniqueName_CellSetStart(myQueryMeasure.MeasureName, "")
                                Else
                                    myQueryMeasure.FormatString = mvarSelectedCube.MeasureFormatFromUniqueName_CellSetStart(myQueryMeasure.MeasureName, "")
                                End If
                                Try
                                    ' The description comes from the ADOMD measure whose
                                    ' UniqueName equals the measure name exactly, case included,
                                    ' reading property index 12. Any exception leaves an empty
                                    ' description.
                                    For Each adomdMeasure In mvarSelectedCube.AdoMDMjere
                                        If adomdMeasure.UniqueName = myQueryMeasure.MeasureName Then
                                            If Not adomdMeasure.Properties(12).Value Is Nothing Then myQueryMeasure.Description = adomdMeasure.Properties(12).Value.ToString()
                                            Exit For
                                        End If
                                    Next
                                Catch ex As Exception
                                    myQueryMeasure.Description = ""
                                End Try
                            Else
                                ' The format string is cleared; the first cube measure whose
                                ' unique name matches, ignoring case, supplies IsCalculated and
                                ' Description.
                                If mvarSelectedCube.ServerType <> GarroTix.Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.MSOLAPServer_2005 Then
                                    myQueryMeasure.FormatString = ""
                                    For Each serverMeasure In mvarSelectedCube.Measures
                                        measureKey = ""
                                        If serverMeasure.UniqueName.ToUpper() = myQueryMeasure.MeasureName.ToUpper() Then
                                            myQueryMeasure.IsCalculated = serverMeasure.IsCalculatedMember
                                            myQueryMeasure.Description = serverMeasure.Description
                                            Exit For
                                        End If
                                    Next
                                End If
                            End If
                            Me.QueryMeasures.Add(myQueryMeasure)
                        Next
                    Else
                        Me.QueryMeasures.Add(DefaultQueryMeasure)
                    End If
                End If
                ' These steps run after QueryMeasures is filled, and each receives this object, so
                ' whatever they read from it includes the measures just added.
                CommonRoutines.ExtractFilterMembers(Me)
                CommonRoutines.ExtractQueryHierarchies(Me)
                rowStrings = Nothing
                columnStrings = Nothing
                ' Both strings are passed in as Nothing; their values afterwards are not used
                ' here.
                GetDimensions_CellSetStart(rowStrings, columnStrings)
                ' A failure while extracting WITH members is ignored, so the cell set stays
                ' assigned.
                Try
                    ExtractWithMembers(WithClause)
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Removes single square brackets but keeps doubled "]]". Example: "[Sales]]Tax]" becomes
    ''' "Sales]]Tax".
    ''' </summary>
    Private Function OcistiZagradeVratiNaziv(ByVal Naziv As String) As String
        Dim result As String = Naziv
        Try
            ' "]]" is swapped for a placeholder so the single-bracket removals below leave it
            ' alone, then swapped back.
            result = result.Replace("]]", "QRDBLBRACKET123||")
            result = result.Replace("]", "")
            result = result.Replace("[", "")
            result = result.Replace("QRDBLBRACKET123||", "]]")
        Catch ex As Exception
            ' A Nothing input fails on the first Replace and ends here, giving an empty string.
            result = ""
        End Try
        Return result
    End Function

    ''' <summary>
    ''' Created on first read, so this property and the two hierarchy properties below never return
    ''' Nothing.
    ''' </summary>
    Public ReadOnly Property QueryTableFilters() As QueryTableFilters
        Get
            If mvarQueryTableFilters Is Nothing Then mvarQueryTableFilters = New QueryTableFilters()
            Return mvarQueryTableFilters
        End Get
    End Property

    Public ReadOnly Property CPColumnQueryHierarchies() As CPQueryHierarchies
        Get
            If mvarColumnQueryHierarchies Is Nothing Then mvarColumnQueryHierarchies = New CPQueryHierarchies()
            Return mvarColumnQueryHierarchies
        End Get
    End Property

    Public ReadOnly Property CPRowQueryHierarchies() As CPQueryHierarchies
        Get
            If mvarRowQueryHierarchies Is Nothing Then mvarRowQueryHierarchies = New CPQueryHierarchies()
            Return mvarRowQueryHierarchies
        End Get
    End Property

    Public Overridable Property RowCount() As Integer
        Get
            Return mvarRowCount
        End Get
        Set(ByVal value As Integer)
            mvarRowCount = value
        End Set
    End Property

    Public Overridable Property ColumnCount() As Integer
        Get
            Return mvarColumnCount
        End Get
        Set(ByVal value As Integer)
            mvarColumnCount = value
        End Set
    End Property

    Public Overridable Property FixedRowCount() As Integer
        Get
            Return mvarFixedRowCount
        End Get
        Set(ByVal value As Integer)
            mvarFixedRowCount = value
        End Set
    End Property

    Public Overridable Property FixedColumnCount() As Integer
        Get
            Return mvarFixedColumnCount
        End Get
        Set(ByVal value As Integer)
            mvarFixedColumnCount = value
        End Set
    End Property

    ''' <summary>
    ''' Does the same work as the DisplayMode setter, except that it always rebuilds through
    ''' PrepareFastGridInfo. Passing the current mode does nothing, not even a rebuild.
    ''' </summary>
    Public Sub SetFastMode(ByVal MyValue As DisplayModeEnum)
        Dim rowIndex, columnIndex As Integer
        Dim myCell As QueryTableCell
        If mvarDisplayMode <> MyValue Then
            ' The field briefly holds the start time in ticks; at the end it is replaced by the
            ' elapsed seconds.
            Me.mvarQueryPrepareGridTime = Now.Ticks
            mvarDisplayMode = MyValue
            If Not mvarDataArray Is Nothing Then
                ' Each cell is disposed before the array is dropped. An exception stops the
                ' disposal loop, but the array is still discarded below.
                Try
                    For rowIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                        For columnIndex = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                            myCell = CType(mvarDataArray.GetValue(rowIndex, columnIndex), QueryTableCell)
                            myCell.Dispose()
                            myCell = Nothing
                        Next
                    Next
                Catch ex As Exception
                End Try
                mvarDataArray = Nothing
            End If
            ' The rebuild runs whether or not an array existed before.
            PrepareFastGridInfo()
            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. Example:
            ' 25,000,000 ticks is stored as 2.5.
            Me.mvarQueryPrepareGridTime = (Now.Ticks - mvarQueryPrepareGridTime) / 10000000.0
        End If
    End Sub

    ''' <summary>
    ''' Changing the mode disposes the current cells, rebuilds grid info for the new mode and stores
    ''' the time taken in seconds. Setting the current mode again does nothing.
    ''' </summary>
    Public Overridable Property DisplayMode() As DisplayModeEnum
        Get
            Return mvarDisplayMode
        End Get
        Set(ByVal value As DisplayModeEnum)
            Dim rowIndex, columnIndex As Integer
            Dim myCell As QueryTableCell
            If mvarDisplayMode <> value Then
                Me.mvarQueryPrepareGridTime = Now.Ticks
                mvarDisplayMode = value
                If Not mvarDataArray Is Nothing Then
                    Try
                        For rowIndex = mvarDataArray.GetLowerBound(0) To mvarDataArray.GetUpperBound(0)
                            For columnIndex = mvarDataArray.GetLowerBound(1) To mvarDataArray.GetUpperBound(1)
                                myCell = CType(mvarDataArray.GetValue(rowIndex, columnIndex), QueryTableCell)
                                myCell.Dispose()
                                myCell = Nothing
                            Next
                        Next
                    Catch ex As Exception
                    End Try
                    mvarDataArray = Nothing
                End If
                ' Only SimpleGrid, PartialGrid and FullGrid start a rebuild; any other value just
                ' leaves the array cleared.
                Select Case mvarDisplayMode
                    Case DisplayModeEnum.SimpleGrid
                        PrepareSimpleGridInfo()
                    Case DisplayModeEnum.PartialGrid
                        PreparePartialGridInfo()
                    Case DisplayModeEnum.FullGrid
                        PrepareFullGridInfo()
                End Select
                Me.mvarQueryPrepareGridTime = (Now.Ticks - mvarQueryPrepareGridTime) / 10000000.0
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only the field changes here; no grid is rebuilt.
    ''' </summary>
    Public Overridable Property SortMode() As SortModeEnum
        Get
            Return mvarSortMode
        End Get
        Set(ByVal value As SortModeEnum)
            If mvarSortMode <> value Then
                mvarSortMode = value
            End If
        End Set
    End Property

    Public ReadOnly Property QueryDrillDown() As QueryDrillDown
        Get
            Return mvarQueryDrillDown
        End Get
    End Property

    Public ReadOnly Property QueryDrillUp() As QueryDrillUp
        Get
            Return mvarQueryDrillUp
        End Get
    End Property

    Public ReadOnly Property DataArray() As Array
        Get
            Return mvarDataArray
        End Get
    End Property

    Public ReadOnly Property QueryParseTime() As Double
        Get
            Return mvarQueryParseTime
        End Get
    End Property

    Public ReadOnly Property QueryPrepareGridTime() As Double
        Get
            Return mvarQueryPrepareGridTime
        End Get
    End Property

    Public ReadOnly Property QueryDisplayTime() As Double
        Get
            Return mvarQueryDisplayTime
        End Get
    End Property

    Public ReadOnly Property QueryPrepareDataTime() As Double
        Get
            Return mvarQueryPrepareDataTime
        End Get
    End Property

    Public ReadOnly Property PartialArrayList() As ArrayList
        Get
            Return mvarPartialArrayList
        End Get
    End Property

    Public Property IsInternalExecution() As Boolean
        Get
            Return mvarIsInternalExecution
        End Get
        Set(ByVal value As Boolean)
            mvarIsInternalExecution = value
        End Set
    End Property

    ''' <summary>
    ''' Parses WithClause into its calculated-member definitions and caches them. The cache is
    ''' reused while it holds entries, and it is cleared only when WithClause becomes empty; a parse
    ''' that keeps nothing is repeated on the next read.
    ''' </summary>
    Public ReadOnly Property WithMemberClauses() As GarroTix.Strings.StringCollection
        Get
            Dim i As Integer
            Dim isMeasure As Boolean
            Dim clauses As String()
            Dim tokens As String()
            Dim memberName As String
            Dim command As String = String.Empty
            memberName = String.Empty
            ' Created on first read, so the property never returns Nothing.
            If mvarWithMemberClauses Is Nothing Then mvarWithMemberClauses = New GarroTix.Strings.StringCollection()
            If WithClause = "" Then
                If mvarWithMemberClauses.Count > 0 Then mvarWithMemberClauses.Clear()
                Return mvarWithMemberClauses
            Else
                If mvarWithMemberClauses.Count > 0 Then
                    Return mvarWithMemberClauses
                Else
                    Try
                        command = WithClause
                        command = CommonRoutines.OptimizeMdxCommand(command)
                        ' Tabs become three spaces, and the text is optimised again after that
                        ' replacement.
                        command = Trim(Replace(command, vbTab, "   "))
                        command = CommonRoutines.OptimizeMdxCommand(command)
                        ' The clause is split at SET, MEMBER, CACHE and CELL CALCULATION, so each
                        ' piece holds one definition.
                        ReDim tokens(3)
                        tokens(0) = "SET"
                        tokens(1) = "MEMBER"
                        tokens(2) = "CACHE"
                        tokens(3) = "CELL CALCULATION"
                        clauses = CommonRoutines.SplitStringByTokens(command, tokens)
                        If Not clauses Is Nothing Then
                            If clauses.Length > 0 Then
                                For i = clauses.GetLowerBound(0) To clauses.GetUpperBound(0)
                                    ' Every "|" is removed from each piece before it is tested.
                                    clauses(i) = Replace(clauses(i), "|", "")
                                    clauses(i) = CommonRoutines.OptimizeMdxCommand(clauses(i))
                                    isMeasure = False
                                    If clauses(i).Length > 0 Then
                                        ' InStr is one-based and CompareMethod.Text ignores case,
                                        ' so a piece is kept only if it begins with MEMBER.
                                        If InStr(clauses(i), "MEMBER", CompareMethod.Text) = 1 Then
                                            memberName = String.Empty
                                            If InStr(clauses(i), "'", CompareMethod.Text) > 0 Then
                                                ' The slice starts at the second character, and its
                                                ' length equals the one-based position of the first
                                                ' quote, so it runs one character past that quote.
                                                ' If the quote is the last character, Substring
                                                ' fails and the Catch returns what was collected so
                                                ' far.
                                                memberName = clauses(i).Substring(1, InStr(clauses(i), "'", CompareMethod.Text))
                                                If memberName <> "" Then
                                                    ' A member whose name text holds "[Measures]" is
                                                    ' left out, whatever its letter case, so only
                                                    ' non-measure calculated members are collected.
                                                    If memberName.IndexOf("[Measures]", StringComparison.OrdinalIgnoreCase) < 0 Then mvarWithMemberClauses.Add(clauses(i))
                                                End If
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        ' Pieces that do not start with MEMBER, have no quote or name a measure
                        ' are left out, so the collection may be empty.
                        Return mvarWithMemberClauses
                    Catch ex As Exception
                        Return mvarWithMemberClauses
                    End Try
                End If
            End If
        End Get
    End Property

End Class
