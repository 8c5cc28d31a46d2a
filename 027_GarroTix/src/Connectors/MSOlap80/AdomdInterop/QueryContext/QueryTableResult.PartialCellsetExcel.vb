' Renders an ADOMD cellset that is neither a pivot nor a mixed table into a C1FlexGrid, and hands
' pivot and mixed tables to DisplayPartialCellset_Pivot. Column-axis members fill header rows and
' row-axis members fill header columns. Each caption carries a level prefix, an optional image,
' and its source Member or MemberProperty as cell user data, and the last fixed row then gets
' hierarchy captions. Data cells are decoded by axis count and server type, with per-measure
' styles, KPI images and cell counts kept in QueryMeasures, whose averages are computed
' afterwards. Any failure is stored in mvarLastError and announced through OnPropertyChanged.
#Region "Imports"

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports System.Xml.XPath
Imports Microsoft.AnalysisServices.AdomdClient
Imports Microsoft.VisualBasic
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1FlexGridPrintable
Imports C1.Win.C1Chart
Imports GarroTix.WinForms
Imports GarroTix.CP3.Expressions
Imports SPDM = GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionModel
Imports GarroTix.Common.Tips
#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


Partial Public Class QueryTableResult

    Inherits QueryResult
    Implements QueryContext.ITableResult

#Region " Methods "

#Region "  Display Methods "

#Region " Excel "

    ''' <summary>
    ''' Displays a portion of the Cellset in the grid and provides repagination information for Excel printing.
    ''' </summary>
    ''' <param name="MyGridControl">Grid where the flattened cellset will be displayed</param>
    ''' <param name="MyResultsModeEnum">An instance of GridResultsModeEnum .OlapResult or .DimensionResult</param>
    ''' <param name="MyImageList16KPI">A ImageList with 16x16 pixels icons for KPI</param>
    ''' <param name="MyImageList32KPI">A ImageList with 32x32 pixels icons for KPI</param>
    ''' <param name="MyImageList16Olap">A ImageList with 16x16 pixels icons for the OLAP objects</param>
    Private Overloads Sub DisplayPartialCellset_Excel(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyResultsModeEnum As GridResultsModeEnum = GridResultsModeEnum.OlapResult, Optional ByRef MyImageList16KPI As ImageList = Nothing, Optional ByRef MyImageList32KPI As ImageList = Nothing, Optional ByRef MyImageList16Olap As ImageList = Nothing)

        ' Pivot and mixed layouts are drawn entirely by DisplayPartialCellset_Pivot with the same
        ' arguments. Returning here means none of the timing, result-mode and counter updates at
        ' the end of this method run for those layouts.
        If (IsPivotTable = True) Or (IsMixedTable) Then
            DisplayPartialCellset_Pivot(MyGridControl, MyResultsModeEnum, MyImageList16KPI, MyImageList32KPI, MyImageList16Olap)
            Exit Sub
        End If

        ' The purpose of this sub is to bind the cell set to the fast grid, after the paging info has been partially calculated.
        'We need these couters in order to be able to do correct repaginations and show the correct amount of data in the same page, or different.

        Dim mycolumnCounter As Integer
        Dim myrowCounter As Integer
        Dim mycellCounter As Integer
        Dim mycellColumnCounter As Integer
        Dim myCurrentCell As Cell
        Dim myErrString As String = ""
        Dim mystring As String
        Dim mycurrentmember As Microsoft.AnalysisServices.AdomdClient.Member
        Dim mycurrentmemberproperty As Microsoft.AnalysisServices.AdomdClient.MemberProperty
        Dim mycurrentposition As Position
        Dim ContainsCalculatedMembers As Boolean = False
        Dim ContainsCalculatedMeasures As Boolean = False
        Dim myCPlevel As Server.Level
        Dim myCalculatedCPMember As Server.Measure
        Dim myCurrentMeasure As QueryMeasure
        Dim myDescription As String
        Dim myCPTableMemberProperty As CPTableMemberProperty
        Dim jj As Integer
        Dim myCPTableMemberPropertyMC As CPTableMemberProperty
        Dim ll As Integer
        Dim ex As Exception
        Dim strdescription As String
        Dim myCPTableMemberPropertyMC2 As CPTableMemberProperty
        Dim mcc1 As Integer
        Dim kk As Integer
        Dim ex2 As Exception
        Dim myMeasureStyle As CellStyle
        Dim ex1 As Exception

        Dim mydata As System.Data.DbType
        Dim ex3 As Exception
        Dim ex4 As Exception
        Dim ex5 As Exception
        Dim ex6 As Exception
        Dim ex7 As Exception
        Dim myCurrentMeasure1 As QueryMeasure
        Dim ex8 As Exception

        ' The start tick count is kept in mvarQueryDisplayTime and turned into elapsed seconds at
        ' the end of the method. The measured time therefore covers header writing, cell decoding
        ' and styling, including an attempt that fails and is caught by the outer handler.
        mvarQueryDisplayTime = Now.Ticks()
        Try

            ' Redrawing is suspended before the many per-cell Item, SetCellStyle and SetUserData
            ' calls so the grid is not repainted after each one. It is set to False again at the
            ' start of the With block, after PrepareFastGrid has run.
            MyGridControl.Redraw = False

            'The correction for different column number in start
            mvarLastSortedCol = -1

            'We prepare the columns for fast work
            PrepareFastGrid(MyGridControl)

            '"Fast" style for displaying the data in the grid
            Dim myDataRowHeader As CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            ' The three named styles are fetched once and reused for every cell. The row-header
            ' style is used for column-axis captions, their property rows and the top-left header
            ' block, the column-header style for row-axis captions and their property columns, and
            ' the data style as the starting style of each data cell.
            Dim myDataColumnHeader As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim myDataStandard As CellStyle = StyleData(MyGridControl, "DataStyle")

            ' Check if Query Measures contains calculated members
            ContainsCalculatedMembers = False
            ' Both flags default to False and are only set from QueryWithMembers when the query
            ' has a WITH clause that yields members. While ContainsCalculatedMembers is False,
            ' every non-measure header member gets image 33 without any QueryWithMembers lookup.
            ContainsCalculatedMeasures = False

            ' ExtractWithMembers runs only for a non-empty WITH clause. The IsWithMemberPresent
            ' and IsWithMeasurePresent results are read only when at least one WITH member was
            ' found.
            If WithClause <> "" Then
                ExtractWithMembers()

                If (QueryWithMembers.Count > 0) Then

                    ContainsCalculatedMembers = QueryWithMembers.IsWithMemberPresent
                    ContainsCalculatedMeasures = QueryWithMembers.IsWithMeasurePresent

                End If
            End If

            ' myCPlevel caches the cube level of the last member looked up and is shared by the
            ' column-axis and row-axis passes. It starts empty, so the first header member always
            ' triggers a LevelFromUniqueName call.
            myCPlevel = Nothing

            ' CPTableMemberProperties is rebuilt on every display. Each header cell whose member
            ' carries properties adds one new CPTableMemberProperty with no duplicate check, so a
            ' member repeated in several positions is added once per occurrence.
            CPTableMemberProperties.Clear()

            'Column headers
            With MyGridControl
                .Redraw = False

                ' The header and data writes below index the grid through mvarFixedRowCount,
                ' mvarFixedColumnCount, mvarRowCount, mvarColumnCount and the grid number
                ' corrections, so PrepareFastGrid and PrepareFastGridForDisplay run before any
                ' cell is written.
                PrepareFastGridForDisplay(MyGridControl)
                ' Column-axis headers: each position becomes one grid column, and its members are
                ' stacked downward, one row per member plus one row per member property. A
                ' positive TableRowHeaderLength selects the truncating variant, while zero or a
                ' negative value writes full captions in the other branch.
                If Not mvarColumnAxis Is Nothing Then
                    'Set the column axis headers
                    If TableRowHeaderLength > 0 Then
                        ' mycolumnCounter starts at the first non-fixed column, so column-axis
                        ' captions sit to the right of the row-header columns and above the data
                        ' columns they label.
                        mycolumnCounter = mvarFixedColumnCount

                        mystring = ""
                        For Each mycurrentposition In mvarColumnAxis.Positions
                            ' Display member captions for row headers.
                            myrowCounter = 0 + GridRowNumberCorrection

                            ' Every position restarts at row GridRowNumberCorrection, so the first
                            ' member of every column lands in the same row. Member properties push
                            ' the following members further down within that column only.
                            For Each mycurrentmember In mycurrentposition.Members

                                mystring = mycurrentmember.Caption

                                ' The level lookup is skipped when the member belongs to the
                                ' cached level, so for three consecutive members on one level
                                ' LevelFromUniqueName runs once. A lookup that returns Nothing
                                ' leaves the cache empty, and the next member looks the level up
                                ' again.
                                If myCPlevel Is Nothing Then
                                    myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                Else
                                    If Not myCPlevel.UniqueName.Equals(mycurrentmember.LevelName) Then
                                        myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                    End If
                                End If

                                'handling the measures displayed across the rows
                                If Not myCPlevel Is Nothing Then

                                    ' The prefix from GetTokenSpace("· ") is put before the
                                    ' caption only when the level is known. Members whose level is
                                    ' not found keep the bare caption and get no image and no
                                    ' property rows.
                                    mystring = myCPlevel.GetTokenSpace("· ") & mystring

                                    mystring = mystring

                                    ' Images are set only when a 16-pixel OLAP list was passed. On
                                    ' a measure level, a measure found with an empty
                                    ' MemberExpression gets image 30, while a measure with an
                                    ' expression or one not found on the level gets image 31.
                                    If Not MyImageList16Olap Is Nothing Then
                                        If myCPlevel.IsMeasureLevel = True Then
                                            myCalculatedCPMember = Nothing
                                            ' Reset to Nothing first so the variable cannot keep a
                                            ' measure from an earlier member when this lookup
                                            ' finds none.
                                            myCalculatedCPMember = myCPlevel.MeasureFromUniqueName(mycurrentmember.UniqueName)
                                            If Not myCalculatedCPMember Is Nothing Then
                                                If myCalculatedCPMember.MemberExpression = "" Then
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(30))
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                            End If
                                        Else
                                            'We're on a standard member
                                            If ContainsCalculatedMembers = True Then
                                                ' A non-measure member gets image 34 when its unique
                                                ' name is among the query's WITH members and image
                                                ' 33 otherwise. The QueryWithMembers lookup is made
                                                ' only when ContainsCalculatedMembers is True.
                                                If QueryWithMembers.Item(mycurrentmember.UniqueName) Is Nothing Then
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(34))
                                                End If
                                            Else
                                                .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                            End If
                                        End If
                                    End If
                                End If

                                ' Truncation keeps the first TableRowHeaderLength characters,
                                ' prefix included, and appends an ellipsis. With a limit of 5, a
                                ' prefixed text "· January" (9 characters) is written as "·
                                ' Jan...". Text of exactly the limit length is written unchanged.
                                If mystring.Length > TableRowHeaderLength Then
                                    .Item(myrowCounter, mycolumnCounter) = mystring.Substring(0, System.Math.Min(TableRowHeaderLength, mystring.Length)) & "..."
                                Else
                                    .Item(myrowCounter, mycolumnCounter) = mystring
                                End If

                                ' The Member is stored as user data next to the displayed text, so
                                ' the source member can be read back from the cell with
                                ' GetUserData.
                                .SetCellStyle(myrowCounter, mycolumnCounter, myDataRowHeader)
                                .SetUserData(myrowCounter, mycolumnCounter, mycurrentmember)
                                ' Property rows are added only for non-measure members of a known
                                ' level. Measure members and members whose level is not found
                                ' never produce property rows, so they take exactly one row.
                                If ((Not myCPlevel Is Nothing) AndAlso (myCPlevel.IsMeasureLevel = False)) Then
                                    'We add the member properties too
                                    If Not mycurrentmember.MemberProperties Is Nothing Then
                                        ' Both a non-Nothing MemberProperties collection and a
                                        ' count above zero are required, otherwise the member
                                        ' takes just its own row.
                                        If mycurrentmember.MemberProperties.Count > 0 Then
                                            ' ExtractMemberProperty is called before the entry is
                                            ' added, so every entry placed in
                                            ' CPTableMemberProperties here has already been
                                            ' extracted.
                                            myCPTableMemberProperty = New CPTableMemberProperty(mycurrentmember, myCPlevel)
                                            myCPTableMemberProperty.ExtractMemberProperty()
                                            CPTableMemberProperties.Add(myCPTableMemberProperty)

                                            ' Property jj goes to row jj+1 below the member, its
                                            ' value converted with CStr and marked " (MP)", with
                                            ' the MemberProperty itself as user data. Example: a
                                            ' member at row 4 with two properties fills rows 5 and
                                            ' 6. The counter becomes 6 here and 7 after the
                                            ' increment below, where the next member starts.
                                            For jj = 0 To mycurrentmember.MemberProperties.Count - 1
                                                .Item(myrowCounter + jj + 1, mycolumnCounter) = CStr(mycurrentmember.MemberProperties(jj).Value) & " (MP)"
                                                .SetCellStyle(myrowCounter + jj + 1, mycolumnCounter, myDataRowHeader)
                                                .SetUserData(myrowCounter + jj + 1, mycolumnCounter, mycurrentmember.MemberProperties(jj))
                                            Next

                                            myrowCounter = myrowCounter + mycurrentmember.MemberProperties.Count

                                        End If
                                    End If
                                End If

                                ' Moves past the member, and past its property rows if any, so the
                                ' next member of the same position starts on a fresh row.
                                myrowCounter = myrowCounter + 1
                            Next
                            ' One grid column per column-axis position, however many member and
                            ' property rows that position produced.
                            mycolumnCounter = mycolumnCounter + 1
                        Next
                    Else

                        ' Uses the same placement, image and property rules as the truncating
                        ' branch. The caption is written bare first and then overwritten with the
                        ' prefixed text when the level is found.
                        mycolumnCounter = mvarFixedColumnCount

                        ' This variant writes captions without truncation. Any exception ends the
                        ' column-header fill and is passed on to the error handling below.
                        Try

                            For Each mycurrentposition In mvarColumnAxis.Positions

                                'Display member captions for row headers.
                                myrowCounter = 0 + GridRowNumberCorrection

                                For Each mycurrentmember In mycurrentposition.Members

                                    ' A member whose level is not found keeps this bare caption.
                                    ' Otherwise the level block below replaces it with the
                                    ' prefixed one.
                                    .Item(myrowCounter, mycolumnCounter) = mycurrentmember.Caption

                                    If myCPlevel Is Nothing Then
                                        myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                    Else
                                        If Not myCPlevel.UniqueName.Equals(mycurrentmember.LevelName) Then
                                            myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                        End If
                                    End If

                                    'handling the measures displayed across the rows
                                    If Not myCPlevel Is Nothing Then

                                        .Item(myrowCounter, mycolumnCounter) = myCPlevel.GetTokenSpace("· ") & mycurrentmember.Caption

                                        If Not MyImageList16Olap Is Nothing Then
                                            If myCPlevel.IsMeasureLevel = True Then
                                                myCalculatedCPMember = Nothing
                                                myCalculatedCPMember = myCPlevel.MeasureFromUniqueName(mycurrentmember.UniqueName)
                                                If Not myCalculatedCPMember Is Nothing Then
                                                    If myCalculatedCPMember.MemberExpression = "" Then
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(30))
                                                    Else
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                    End If
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                'We're on a standard member
                                                If ContainsCalculatedMembers = True Then
                                                    If QueryWithMembers.Item(mycurrentmember.UniqueName) Is Nothing Then
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                    Else
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(34))
                                                    End If
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                End If
                                            End If
                                        End If
                                    End If

                                    '24.05.2007
                                    .SetCellStyle(myrowCounter, mycolumnCounter, myDataRowHeader)
                                    .SetUserData(myrowCounter, mycolumnCounter, mycurrentmember)
                                    If ((Not myCPlevel Is Nothing) AndAlso (myCPlevel.IsMeasureLevel = False)) Then
                                        'We add the member properties too
                                        If Not mycurrentmember.MemberProperties Is Nothing Then
                                            If mycurrentmember.MemberProperties.Count > 0 Then
                                                myCPTableMemberProperty = New CPTableMemberProperty(mycurrentmember, myCPlevel)
                                                myCPTableMemberProperty.ExtractMemberProperty()
                                                CPTableMemberProperties.Add(myCPTableMemberProperty)

                                                ' Property rows use the same layout as in the
                                                ' truncating branch: property jj goes to row
                                                ' myrowCounter+jj+1 with the " (MP)" suffix. The
                                                ' counter is then moved past them so the next member
                                                ' lands below the last property.
                                                For jj = 0 To mycurrentmember.MemberProperties.Count - 1
                                                    '24.05.2007
                                                    .Item(myrowCounter + jj + 1, mycolumnCounter) = CStr(mycurrentmember.MemberProperties(jj).Value) & " (MP)"
                                                    .SetCellStyle(myrowCounter + jj + 1, mycolumnCounter, myDataRowHeader)
                                                    .SetUserData(myrowCounter + jj + 1, mycolumnCounter, mycurrentmember.MemberProperties(jj))
                                                Next

                                                myrowCounter = myrowCounter + mycurrentmember.MemberProperties.Count

                                            End If
                                        End If
                                    End If

                                    myrowCounter = myrowCounter + 1
                                Next
                                mycolumnCounter = mycolumnCounter + 1
                            Next
                        Catch ex
                            ' The rethrow passes any failure to the outer Catch, which records
                            ' mvarLastError. The row headers and data cells are then not written
                            ' for this display.
                            Throw
                        End Try
                    End If

                End If

                ' Row-axis headers are written only when the row axis exists and has at least one
                ' position. Otherwise the header columns stay without member captions and the
                ' hierarchy-caption step inside this block is skipped too.
                If Not mvarRowAxis Is Nothing AndAlso Not mvarRowAxis.Positions Is Nothing AndAlso _
                   mvarRowAxis.Positions.Count > 0 Then
                    ' Row headers start at column GridColumnNumberCorrection rather than column 0,
                    ' and both row-axis variants start each member pass from there.
                    mcc1 = GridColumnNumberCorrection
                    If Not RowAxis Is Nothing AndAlso RowAxis.Positions.Count > 0 _
                            AndAlso ColumnAxis IsNot Nothing AndAlso ColumnAxis.Positions.Count > 0 Then
                    End If
                    ' A positive TableColumnHeaderLength fills row by row: one grid row per
                    ' position starting at mvarFixedRowCount, members from left to right, each
                    ' member's properties in the columns right after it, and captions truncated to
                    ' the limit. Otherwise the column-by-column branch below writes full captions.
                    If TableColumnHeaderLength > 0 Then
                        myrowCounter = mvarFixedRowCount

                        strdescription = ""
                        For Each mycurrentposition In mvarRowAxis.Positions

                            mycolumnCounter = mcc1
                            For Each mycurrentmember In mycurrentposition.Members

                                strdescription = mycurrentmember.Caption
                                If myCPlevel Is Nothing Then
                                    myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                Else
                                    If Not myCPlevel.UniqueName.Equals(mycurrentmember.LevelName) Then
                                        myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                    End If
                                End If


                                'handling the measures displayed across the rows
                                If Not myCPlevel Is Nothing Then
                                    ' The prefix and image rules are the same as for column
                                    ' headers. They are checked against the cached level, which
                                    ' may still hold the level of the last column-axis member, so
                                    ' the first row member reuses it when the unique names match.
                                    strdescription = myCPlevel.GetTokenSpace("· ") & strdescription
                                    If Not MyImageList16Olap Is Nothing Then
                                        If myCPlevel.IsMeasureLevel = True Then
                                            myCalculatedCPMember = Nothing
                                            myCalculatedCPMember = myCPlevel.MeasureFromUniqueName(mycurrentmember.UniqueName)
                                            If Not myCalculatedCPMember Is Nothing Then
                                                If myCalculatedCPMember.MemberExpression = "" Then
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(30))
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                End If
                                            Else
                                                .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                            End If
                                        Else
                                            'We're on a standard member
                                            If ContainsCalculatedMembers = True Then
                                                If QueryWithMembers.Item(mycurrentmember.UniqueName) Is Nothing Then
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                Else
                                                    .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(34))
                                                End If
                                            Else
                                                .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                            End If
                                        End If
                                    End If
                                End If
                                ' Example: with TableColumnHeaderLength 4, a prefixed text "·
                                ' Europe" becomes "· Eu...". The ellipsis is added on top of the
                                ' limit, so the cell shows up to limit plus three characters.
                                If strdescription.Length > TableColumnHeaderLength Then
                                    .Item(myrowCounter, mycolumnCounter) = strdescription.Substring(0, System.Math.Min(TableColumnHeaderLength, strdescription.Length)) & "..."
                                Else
                                    .Item(myrowCounter, mycolumnCounter) = strdescription
                                End If
                                .SetCellStyle(myrowCounter, mycolumnCounter, myDataColumnHeader)
                                .SetUserData(myrowCounter, mycolumnCounter, mycurrentmember)

                                ' Row-axis property values are written as they come, without CStr
                                ' or the " (MP)" suffix used on column-axis properties. They go
                                ' into the columns to the right of the member rather than into
                                ' rows below it.
                                If Not myCPlevel Is Nothing AndAlso myCPlevel.IsMeasureLevel = False Then

                                    'We add the member properties too
                                    If Not mycurrentmember.MemberProperties Is Nothing Then
                                        If mycurrentmember.MemberProperties.Count > 0 Then
                                            myCPTableMemberPropertyMC = New CPTableMemberProperty(mycurrentmember, myCPlevel)
                                            myCPTableMemberPropertyMC.ExtractMemberProperty()
                                            CPTableMemberProperties.Add(myCPTableMemberPropertyMC)

                                            For ll = 0 To mycurrentmember.MemberProperties.Count - 1
                                                .Item(myrowCounter, mycolumnCounter + ll + 1) = mycurrentmember.MemberProperties(ll).Value
                                                .SetCellStyle(myrowCounter, mycolumnCounter + ll + 1, myDataColumnHeader)
                                                .SetUserData(myrowCounter, mycolumnCounter + ll + 1, mycurrentmember.MemberProperties(ll))
                                            Next

                                            ' Skipping past the property columns keeps the next
                                            ' member to the right of the last property. Example: a
                                            ' member at column 1 with 2 properties fills columns 2
                                            ' and 3. The counter becomes 3 here and 4 after the
                                            ' increment below.
                                            mycolumnCounter = mycolumnCounter + mycurrentmember.MemberProperties.Count

                                        End If
                                    End If


                                End If

                                mycolumnCounter = mycolumnCounter + 1

                            Next

                            ' Each position takes exactly one grid row in this variant, because
                            ' properties spread sideways.
                            myrowCounter = myrowCounter + 1
                        Next
                    Else

                        Dim ii As Integer
                        Dim pkpos, dimensioncount, resultcount2 As Integer

                        pkpos = 0
                        ' Column-by-column fill: the member count of the first position decides
                        ' how many member columns are written. Members(ii) is read on every
                        ' position, and an exception anywhere in this fill is swallowed by the
                        ' empty Catch below, which ends the row-header fill while the method
                        ' carries on with hierarchy captions.
                        dimensioncount = mvarRowAxis.Positions(0).Members.Count

                        resultcount2 = mvarRowAxis.Positions.Count
                        ' All member columns start at GridColumnNumberCorrection, as in the
                        ' row-by-row variant.
                        mycolumnCounter = mcc1

                        Try

                            For ii = 0 To dimensioncount - 1

                                ' Each member index restarts at the first data row, so member ii
                                ' of every position lands in the same column, one row per
                                ' position.
                                myrowCounter = mvarFixedRowCount

                                For Each mycurrentposition In mvarRowAxis.Positions
                                    mycurrentmember = mycurrentposition.Members(ii)

                                    ' A Nothing member writes nothing and does not advance
                                    ' myrowCounter, so the next position's member is written into
                                    ' the same row.
                                    If mycurrentmember Is Nothing Then
                                        'No member on this position
                                    Else
                                        .Item(myrowCounter, mycolumnCounter) = mycurrentmember.Caption

                                        If myCPlevel Is Nothing Then
                                            myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                        Else
                                            If Not myCPlevel.UniqueName.Equals(mycurrentmember.LevelName) Then
                                                myCPlevel = mvarSelectedCube.LevelFromUniqueName(mycurrentmember.LevelName)
                                            End If
                                        End If

                                        If Not myCPlevel Is Nothing Then

                                            ' The prefixed caption replaces the bare one only when
                                            ' the level is found. With no level, the Else branch
                                            ' below still sets header style and user data, but
                                            ' adds no image and no property columns.
                                            .Item(myrowCounter, mycolumnCounter) = myCPlevel.GetTokenSpace("· ") & mycurrentmember.Caption

                                            If Not MyImageList16Olap Is Nothing Then
                                                If myCPlevel.IsMeasureLevel = True Then
                                                    myCalculatedCPMember = Nothing
                                                    myCalculatedCPMember = myCPlevel.MeasureFromUniqueName(mycurrentmember.UniqueName)
                                                    If Not myCalculatedCPMember Is Nothing Then
                                                        If myCalculatedCPMember.MemberExpression = "" Then
                                                            .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(30))
                                                        Else
                                                            .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                        End If
                                                    Else
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(31))
                                                    End If
                                                Else
                                                    'We're on a standard member
                                                    If ContainsCalculatedMembers = True Then
                                                        If QueryWithMembers.Item(mycurrentmember.UniqueName) Is Nothing Then
                                                            .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                        Else
                                                            .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(34))
                                                        End If
                                                    Else
                                                        .SetCellImage(myrowCounter, mycolumnCounter, MyImageList16Olap.Images(33))
                                                    End If
                                                End If
                                            End If

                                            ' Header style and Member user data are set on the
                                            ' caption cell. The hierarchy-caption pass below reads
                                            ' the Member back from the first non-fixed row of each
                                            ' fixed column.
                                            .SetCellStyle(myrowCounter, mycolumnCounter, myDataColumnHeader)
                                            .SetUserData(myrowCounter, mycolumnCounter, mycurrentmember)

                                            ' The properties of member ii fill the columns right
                                            ' after it on the current row. The column counter is
                                            ' not moved here, because the shift for the whole
                                            ' member column happens once, after all positions.
                                            If Not myCPlevel.IsMeasureLevel Then
                                                If Not mycurrentmember.MemberProperties Is Nothing Then
                                                    If mycurrentmember.MemberProperties.Count > 0 Then
                                                        myCPTableMemberPropertyMC2 = New CPTableMemberProperty(mycurrentmember, myCPlevel)
                                                        myCPTableMemberPropertyMC2.ExtractMemberProperty()
                                                        CPTableMemberProperties.Add(myCPTableMemberPropertyMC2)

                                                        ' The column step after the position loop is 1 plus
                                                        ' the property count of member ii on the first
                                                        ' position. Example: if that member has 3
                                                        ' properties, the next member column starts 4
                                                        ' columns to the right.
                                                        For kk = 0 To mycurrentmember.MemberProperties.Count - 1
                                                            .Item(myrowCounter, mycolumnCounter + kk + 1) = mycurrentmember.MemberProperties(kk).Value
                                                            .SetCellStyle(myrowCounter, mycolumnCounter + kk + 1, myDataColumnHeader)
                                                            .SetUserData(myrowCounter, mycolumnCounter + kk + 1, mycurrentmember.MemberProperties(kk))
                                                        Next


                                                    End If
                                                End If
                                            End If
                                        Else
                                            .SetCellStyle(myrowCounter, mycolumnCounter, myDataColumnHeader)
                                            .SetUserData(myrowCounter, mycolumnCounter, mycurrentmember)
                                        End If

                                        myrowCounter = myrowCounter + 1
                                    End If

                                Next

                                'First column width POSITION - column width
                                mycolumnCounter = mycolumnCounter + _
                                                          (1 + mvarRowAxis.Positions(0).Members(ii).MemberProperties.Count)

                            Next
                        Catch ex2
                        End Try

                    End If


                    ' Hierarchy captions: the last fixed row, above the row headers, gets one
                    ' caption per fixed column. The caption is derived from the user data in the
                    ' first non-fixed row of that column, and this step requires at least one
                    ' fixed row and one fixed column.
                    If FixedColumnCount > 0 AndAlso FixedRowCount > 0 Then
                        Dim hierarchyName As String = ""
                        If Not .Rows Is Nothing AndAlso .Rows.Fixed >= 1 AndAlso _
                        Not .Cols Is Nothing AndAlso mvarFixedColumnCount > 0 Then
                            For mycolumnCounter = 0 To mvarFixedColumnCount - 1
                                ' The exact type check sorts cells three ways: a cell holding a
                                ' Member gets a hierarchy caption and image, one holding a
                                ' MemberProperty gets the property name, and any other content,
                                ' including no user data, leaves the caption cell untouched.
                                If Not .GetUserData(.Rows.Fixed, mycolumnCounter) Is Nothing AndAlso _
                               .GetUserData(.Rows.Fixed, mycolumnCounter).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then

                                    mycurrentmember = .GetUserData(.Rows.Fixed, mycolumnCounter)
                                    Dim myHeirarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                                    ' When GetParentHeirarchy returns Nothing, hierarchyName stays
                                    ' empty and nothing is written for that column.
                                    myHeirarchy = mvarSelectedCube.GetParentHeirarchy(mycurrentmember)
                                    hierarchyName = ""
                                    If Not myHeirarchy Is Nothing Then
                                        hierarchyName = myHeirarchy.UniqueName
                                        ' Brackets are stripped from the unique name.
                                        ' "[Time].[Calendar]" becomes "[Time.Calendar]" after the
                                        ' Replace, and "Time.Calendar" after the first and last
                                        ' characters are dropped.
                                        hierarchyName = Replace(hierarchyName, "].[", ".")
                                        hierarchyName = hierarchyName.Substring(1, hierarchyName.Length - 2)

                                        ' Truncation applies only when TableColumnHeaderLength is
                                        ' positive, using the same rule as the row captions: keep
                                        ' the limit's worth of characters and add an ellipsis.
                                        If TableColumnHeaderLength > 0 Then
                                            If hierarchyName.Length > TableColumnHeaderLength Then
                                                hierarchyName = hierarchyName.Substring(0, System.Math.Min(TableColumnHeaderLength, hierarchyName.Length)) & "..."
                                            End If
                                        End If

                                        ' The caption goes into the last fixed row, directly above
                                        ' the first row header in the same column. The Heirarchy
                                        ' object is kept as user data, as member headers keep
                                        ' their Member.
                                        .Item(.Rows.Fixed - 1, mycolumnCounter) = hierarchyName
                                        .SetUserData(.Rows.Fixed - 1, mycolumnCounter, myHeirarchy)

                                        If Not MyImageList16Olap Is Nothing Then
                                            ' Image choice: a hierarchy whose unique name differs
                                            ' from its dimension's picks by server type and
                                            ' HierarchyOrigin (48, 47 or 46, with 46 also for any
                                            ' other origin), and other server types get 11. A
                                            ' hierarchy equal to its dimension picks by dimension
                                            ' kind: 6 for standard or unknown, 9 for time, 10 for
                                            ' measure.
                                            If Not myHeirarchy.UniqueName.Equals(myHeirarchy.Dimension.UniqueName) Then
                                                If myHeirarchy.ServerType = OlapServerType.OlapTypeServer Then

                                                    Select Case myHeirarchy.HierarchyOrigin
                                                        Case HierarchyOriginEnum.User_Attribute
                                                            .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(48))
                                                        Case HierarchyOriginEnum.Parent_Child
                                                            .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(47))
                                                        Case HierarchyOriginEnum.User_Hierarchy
                                                            .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(46))
                                                        Case Else
                                                            .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(46))
                                                    End Select
                                                Else
                                                    'We're on OWC
                                                    .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(11))
                                                End If
                                            Else
                                                'We're on a dimension
                                                If myHeirarchy.Dimension.IsStandardDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(6))
                                                ElseIf myHeirarchy.Dimension.IsTimeDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(9))
                                                ElseIf myHeirarchy.Dimension.IsMeasureDimension Then
                                                    .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(10))
                                                Else
                                                    .SetCellImage(.Rows.Fixed - 1, mycolumnCounter, MyImageList16Olap.Images(6))
                                                End If
                                            End If
                                        End If
                                    End If

                                Else
                                    'We handle the member properties here
                                    If Not .GetUserData(.Rows.Fixed, mycolumnCounter) Is Nothing AndAlso _
                                            .GetUserData(.Rows.Fixed, mycolumnCounter).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.MemberProperty) Then
                                        mycurrentmemberproperty = .GetUserData(.Rows.Fixed, mycolumnCounter)
                                        ' A property column is labelled with the property name
                                        ' plus " (MP)", truncated by the same rule, and keeps the
                                        ' MemberProperty as user data. No image is set for it.
                                        hierarchyName = mycurrentmemberproperty.Name & " (MP)"
                                        If TableColumnHeaderLength > 0 Then
                                            If hierarchyName.Length > TableColumnHeaderLength Then
                                                hierarchyName = hierarchyName.Substring(0, System.Math.Min(TableColumnHeaderLength, hierarchyName.Length)) & "..."
                                            End If
                                        End If
                                        .Item(.Rows.Fixed - 1, mycolumnCounter) = hierarchyName
                                        .SetUserData(.Rows.Fixed - 1, mycolumnCounter, mycurrentmemberproperty)
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

                ' The display string from GetCellPropertyToDisplay is computed once for the
                ' cellset and passed to every GetCellValue call below.
                myErrString = Server.CellPropertyRoutines.GetCellPropertyToDisplay(mvarCellSet)


                myCurrentMeasure = Nothing
                ' Counters are reset before decoding, so the IncreaseTrueCellCount calls below
                ' count only this display. MeasuresPrepare runs only when there is at least one
                ' query measure.
                If Not Me.QueryMeasures Is Nothing AndAlso Me.QueryMeasures.Count > 0 Then

                    For Each myCurrentMeasure In Me.QueryMeasures
                        myCurrentMeasure.ResetCellCount()
                    Next
                    MeasuresPrepare()
                End If


                'PART 1 Cellset decoding

                'This code means the query returns no results!
                If mvarCellSet.Cells Is Nothing Or (mvarCellSet.Cells.Count = 0) Then
                    'Empty cellset: nothing to decode
                Else

                    ' From here on the cellset has cells. A cellset with no axes holds a single
                    ' value, which is written to grid cell (0,0) with no style, measure or user
                    ' data.
                    If mvarCellSet.Axes.Count = 0 Then
                        .Item(0, 0) = Server.CellPropertyRoutines.GetCellValue(mvarCellSet.Item(0), myErrString)

                    ElseIf mvarCellSet.Axes.Count = 1 Then
                        'Verifies if the Cellset returns only the column dimension - the Measures dimension on the rows

                        myrowCounter = mvarFixedRowCount
                        ' One-axis cellsets: each cell is addressed by its column ordinal alone,
                        ' so every grid row from mvarFixedRowCount onward reads the same cells.
                        ' The data style is passed to SetKPI and is the style then applied to the
                        ' cell.
                        For mycellCounter = 0 To mvarRowCount - 1
                            'Fill one row
                            mycolumnCounter = mvarFixedColumnCount
                            For mycellColumnCounter = 0 To mvarColumnCount - 1
                                myMeasureStyle = myDataStandard
                                ' Cells are fetched here with the single-ordinal Item form, unlike
                                ' the Cells(column, row) form used for two or more axes.
                                myCurrentCell = mvarCellSet.Item(mycellColumnCounter)

                                .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)

                                myCurrentMeasure = Nothing
                                ' Measure lookup, data type preparation and KPI drawing are
                                ' attempted only for a cell with a value. Any exception there is
                                ' swallowed, so the cell still gets its text, style and user data.
                                Try
                                    If Not myCurrentCell Is Nothing AndAlso Not myCurrentCell.Value Is Nothing Then
                                        ' GetFastQueryMeasure is given the grid and the cell's
                                        ' grid position, and it runs only after all header cells
                                        ' and their user data are in place.
                                        myCurrentMeasure = GetFastQueryMeasure(MyGridControl, myrowCounter, mycolumnCounter)
                                        If Not myCurrentMeasure Is Nothing Then myCurrentMeasure.PrepareMeasureDataType(myCurrentCell)
                                        If Not myCurrentMeasure Is Nothing AndAlso Not myCurrentMeasure.KPI Is Nothing Then
                                            SetKPI(MyGridControl, myCurrentMeasure, myCurrentCell, MyImageList32KPI, myMeasureStyle, mycolumnCounter, myrowCounter)
                                        End If
                                    End If

                                Catch ex3
                                End Try

                                ' The true cell count rises only when a measure was found, which
                                ' in this branch happens only for cells that have a value.
                                If Not myCurrentMeasure Is Nothing Then myCurrentMeasure.IncreaseTrueCellCount()

                                .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                ' Each data cell keeps its Cell object as user data, whatever its
                                ' value or style.
                                .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)

                                mycolumnCounter = mycolumnCounter + 1
                            Next
                            myrowCounter = myrowCounter + 1
                        Next

                    Else

                        ' With two or more axes the fill depends on the cube's server type. A
                        ' server type not listed in any Case writes no data cells, although the
                        ' averages below are still computed.
                        Select Case mvarSelectedCube.ServerType
                            Case OlapServerType.OlapTypeAnalysisServices2000, OlapServerType.OlapTypeAnalysisServices2005, OlapServerType.OlapTypeAnalysisServices2008, OlapServerType.OlapTypeExcelService
                                myrowCounter = mvarFixedRowCount
                                ' Row-major fill: for each result row, cells are read as
                                ' Cells(column, row) and written from mvarFixedColumnCount onward.
                                ' Grid cell (mvarFixedRowCount + r, mvarFixedColumnCount + c)
                                ' therefore shows cellset cell (c, r).
                                For mycellCounter = 0 To mvarRowCount - 1
                                    'Fill one row
                                    mycolumnCounter = mvarFixedColumnCount
                                    For mycellColumnCounter = 0 To mvarColumnCount - 1
                                        myMeasureStyle = myDataStandard
                                        myCurrentCell = CellSet.Cells(mycellColumnCounter, mycellCounter)

                                        .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)
                                        If Not myCurrentCell Is Nothing Then
                                            myCurrentMeasure = Nothing
                                            myCurrentMeasure = GetFastQueryMeasure(MyGridControl, myrowCounter, mycolumnCounter)
                                            ' Styling for a cell with a measure happens in this
                                            ' order. First comes a grid style named
                                            ' "<caption>_MeasureStyle" if one exists. Then a
                                            ' numeric value accepted by Applayable gets the style
                                            ' from GetMeasureStyle, while an empty value gets the
                                            ' "<caption>_MINIMUM" style when an exception is
                                            ' defined and empty cells are not excluded. A later
                                            ' step overrides an earlier one only when it applies.
                                            If Not myCurrentMeasure Is Nothing Then
                                                'with measurenames
                                                If Not .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                    myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle")
                                                End If

                                                ' The count rises before the value is read, so empty
                                                ' and unreadable cells also count toward the
                                                ' measure's true cell count.
                                                myCurrentMeasure.IncreaseTrueCellCount()


                                                ' Reading Value is tried once inside a Try. If the
                                                ' read throws, control jumps to after113 and the
                                                ' cell is styled as an empty one.
                                                Try
                                                    If Not myCurrentCell.Value Is Nothing Then

                                                    End If

                                                Catch ex4
                                                    GoTo after113
                                                End Try

                                                ' PrepareMeasureDataType is called with the cell
                                                ' before the measure's IsNumeric flag is read.
                                                If Not myCurrentCell.Value Is Nothing Then
                                                    myCurrentMeasure.PrepareMeasureDataType(myCurrentCell)
                                                    If myCurrentMeasure.IsNumeric = True Then
                                                        ' A numeric measure whose cell value is not numeric
                                                        ' is marked IsFailedMeasure, and the cell keeps the
                                                        ' style chosen so far. For example, a text value on
                                                        ' a numeric measure sets the flag, and no
                                                        ' GetMeasureStyle lookup is made.
                                                        If IsNumeric(myCurrentCell.Value) Then
                                                            If myCurrentMeasure.Applayable(CDbl(myCurrentCell.Value)) Then
                                                                myMeasureStyle = GetMeasureStyle(MyGridControl, myCurrentMeasure, CDbl(myCurrentCell.Value))
                                                            End If
                                                        Else
                                                            myCurrentMeasure.IsFailedMeasure = True
                                                        End If
                                                    End If
                                                Else

after113:
                                                    ' Both empty values and values that threw on read
                                                    ' end here. The _MINIMUM style is used only if the
                                                    ' grid defines it.
                                                    If myCurrentMeasure.IsExceptionDefined AndAlso _
                                                        myCurrentMeasure.ExcludeEmptyCells = False Then
                                                        If Not .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                            myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        ' The style is applied after all decisions, so the last
                                        ' one taken wins. The Cell is kept as user data for every
                                        ' data cell, empty ones included.
                                        .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                        .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)

                                        mycolumnCounter = mycolumnCounter + 1
                                    Next
                                    myrowCounter = myrowCounter + 1
                                Next


                            ' OlapTypeServer splits three ways. KPI-aware filling is used when
                            ' KPIs are defined and both KPI image lists are given, row-major
                            ' filling when the measures sit on an axis, and column-by-column
                            ' filling when MeasuresAxisPosition is None.
                            Case OlapServerType.OlapTypeServer

                                ' KPI handling needs KPIs defined on the result and both KPI image
                                ' lists. A missing 16-pixel KPI list turns it off even though only
                                ' the 32-pixel list is passed to SetKPI.
                                If Me.IsKPIdefined AndAlso _
                                Not MyImageList16KPI Is Nothing AndAlso Not MyImageList32KPI Is Nothing Then
                                    myrowCounter = mvarFixedRowCount
                                    For mycellCounter = 0 To mvarRowCount - 1
                                        'Fill one row
                                        mycolumnCounter = mvarFixedColumnCount
                                        For mycellColumnCounter = 0 To mvarColumnCount - 1
                                            myMeasureStyle = myDataStandard
                                            myCurrentCell = CellSet.Cells(mycellColumnCounter, mycellCounter)
                                            .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)
                                            If Not myCurrentCell Is Nothing Then
                                                myCurrentMeasure = Nothing
                                                myCurrentMeasure = GetFastQueryMeasure(MyGridControl, myrowCounter, mycolumnCounter)
                                                If Not myCurrentMeasure Is Nothing Then
                                                    'with measurenames
                                                    If Not .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                        myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle")
                                                    End If

                                                    myCurrentMeasure.IncreaseTrueCellCount()


                                                    ' This is the same read probe as in the other
                                                    ' branches: a Value read that throws goes straight
                                                    ' to the empty-cell styling at after114.
                                                    Try
                                                        If Not myCurrentCell.Value Is Nothing Then

                                                        End If

                                                    Catch ex5
                                                        GoTo after114
                                                    End Try

                                                    If Not myCurrentCell.Value Is Nothing Then
                                                        myCurrentMeasure.PrepareMeasureDataType(myCurrentCell)
                                                        If myCurrentMeasure.IsNumeric = True Then
                                                            ' For a numeric measure with a KPI, SetKPI receives
                                                            ' the cell and the 32-pixel KPI images, and
                                                            ' threshold styling is not applied. Only numeric
                                                            ' measures without a KPI go through Applayable and
                                                            ' GetMeasureStyle.
                                                            If Not myCurrentMeasure.KPI Is Nothing Then
                                                                SetKPI(MyGridControl, myCurrentMeasure, myCurrentCell, MyImageList32KPI, myMeasureStyle, mycolumnCounter, myrowCounter)

                                                            ElseIf myCurrentMeasure.IsNumeric = True Then
                                                                If IsNumeric(myCurrentCell.Value) Then
                                                                    If myCurrentMeasure.Applayable(CDbl(myCurrentCell.Value)) Then
                                                                        myMeasureStyle = GetMeasureStyle(MyGridControl, myCurrentMeasure, CDbl(myCurrentCell.Value))
                                                                    End If
                                                                Else
                                                                    myCurrentMeasure.IsFailedMeasure = True
                                                                End If
                                                            End If
                                                        End If
                                                    Else

after114:
                                                        If myCurrentMeasure.IsExceptionDefined AndAlso _
                                                            myCurrentMeasure.ExcludeEmptyCells = False Then
                                                            If Not .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                            .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)

                                            mycolumnCounter = mycolumnCounter + 1
                                        Next
                                        myrowCounter = myrowCounter + 1
                                    Next
                                Else

                                    myrowCounter = mvarFixedRowCount

                                    ' Without KPI handling, a known measures location uses the
                                    ' same row-major fill and styling as the Analysis Services
                                    ' branch, with its own after115 label for unreadable values.
                                    If MeasuresAxisPosition <> QueryMeasure.MeasuresLocationEnum.None Then
                                        For mycellCounter = 0 To mvarRowCount - 1
                                            'Fill one row
                                            mycolumnCounter = mvarFixedColumnCount
                                            For mycellColumnCounter = 0 To mvarColumnCount - 1
                                                myMeasureStyle = myDataStandard
                                                myCurrentCell = CellSet.Cells(mycellColumnCounter, mycellCounter)
                                                .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)
                                                If Not myCurrentCell Is Nothing Then
                                                    myCurrentMeasure = Nothing
                                                    myCurrentMeasure = GetFastQueryMeasure(MyGridControl, myrowCounter, mycolumnCounter)
                                                    If Not myCurrentMeasure Is Nothing Then
                                                        'with measurenames
                                                        If Not .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                            myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MeasureStyle")
                                                        End If

                                                        myCurrentMeasure.IncreaseTrueCellCount()


                                                        Try
                                                            If Not myCurrentCell.Value Is Nothing Then

                                                            End If

                                                        Catch ex6
                                                            GoTo after115
                                                        End Try

                                                        If Not myCurrentCell.Value Is Nothing Then
                                                            myCurrentMeasure.PrepareMeasureDataType(myCurrentCell)
                                                            If myCurrentMeasure.IsNumeric = True Then
                                                                If IsNumeric(myCurrentCell.Value) Then
                                                                    If myCurrentMeasure.Applayable(CDbl(myCurrentCell.Value)) Then
                                                                        myMeasureStyle = GetMeasureStyle(MyGridControl, myCurrentMeasure, CDbl(myCurrentCell.Value))
                                                                    End If
                                                                Else
                                                                    myCurrentMeasure.IsFailedMeasure = True
                                                                End If
                                                            End If
                                                        Else

after115:
                                                            If myCurrentMeasure.IsExceptionDefined AndAlso _
                                                                myCurrentMeasure.ExcludeEmptyCells = False Then
                                                                If Not .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                    myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM")
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                                .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)

                                                mycolumnCounter = mycolumnCounter + 1
                                            Next
                                            myrowCounter = myrowCounter + 1
                                        Next
                                    Else

                                        ' Measures location None: the grid is filled column by
                                        ' column, and for each column the measure is looked up
                                        ' once. A column with no measure gets plain values in the
                                        ' data style.
                                        mycolumnCounter = mvarFixedColumnCount
                                        mydata = DbType.AnsiString
                                        Try
                                            For mycellColumnCounter = 0 To mvarColumnCount - 1
                                                myrowCounter = mvarFixedRowCount

                                                myCurrentMeasure = Nothing
                                                ' The lookup uses grid row mvarFixedRowCount of this
                                                ' column, and that one measure serves every row of
                                                ' the column.
                                                myCurrentMeasure = GetFastQueryMeasure(MyGridControl, myrowCounter, mycolumnCounter)
                                                ' myMeasureStyle is reset to the data style once per
                                                ' column, not once per cell. A style picked for one
                                                ' cell therefore carries over to later cells in the
                                                ' same column until another step replaces it.
                                                myMeasureStyle = myDataStandard
                                                If Not myCurrentMeasure Is Nothing Then

                                                    For mycellCounter = 0 To mvarRowCount - 1
                                                        myCurrentCell = CellSet.Cells(mycellColumnCounter, mycellCounter)

                                                        .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)
                                                        If Not myCurrentCell Is Nothing Then
                                                            ' Each per-cell step in this column is wrapped
                                                            ' separately: counting, the value read, type
                                                            ' preparation and styling. A failure in one of them
                                                            ' skips only that step, and the cell is still
                                                            ' written.
                                                            Try
                                                                myCurrentMeasure.IncreaseTrueCellCount()
                                                            Catch ex7
                                                            End Try
                                                            Try
                                                                If Not myCurrentCell.Value Is Nothing Then
                                                                End If
                                                            Catch ex8
                                                                GoTo after116
                                                            End Try
                                                            If Not myCurrentCell.Value Is Nothing Then

                                                                Try
                                                                    myCurrentMeasure.PrepareMeasureDataType(myCurrentCell)
                                                                Catch ex1
                                                                End Try


                                                                Try


                                                                    If myCurrentMeasure.IsNumeric Then

                                                                        If IsNumeric(myCurrentCell.Value) Then
                                                                            If myCurrentMeasure.Applayable(CDbl(myCurrentCell.Value)) Then
                                                                                myMeasureStyle = GetMeasureStyle(MyGridControl, myCurrentMeasure, CDbl(myCurrentCell.Value))
                                                                            End If
                                                                        Else
                                                                            myCurrentMeasure.IsFailedMeasure = True

                                                                        End If
                                                                    End If


                                                                Catch ex
                                                                End Try


                                                            Else

' Empty or unreadable values get the _MINIMUM style under the same conditions as in the other
' branches, written here as nested tests.
after116:
                                                                If myCurrentMeasure.IsExceptionDefined Then
                                                                    If myCurrentMeasure.ExcludeEmptyCells = False Then
                                                                        If Not .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                            myMeasureStyle = .Styles(myCurrentMeasure.MeasureCaption & "_MINIMUM")
                                                                        End If
                                                                    End If
                                                                End If
                                                            End If
                                                        End If


                                                        .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                                        .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)

                                                        myrowCounter = myrowCounter + 1
                                                    Next
                                                Else
                                                    ' When the column has no measure, values are written
                                                    ' as they come with the data style and their Cell as
                                                    ' user data, and no counts are kept.
                                                    For mycellCounter = 0 To mvarRowCount - 1
                                                        myCurrentCell = CellSet.Cells(mycellColumnCounter, mycellCounter)

                                                        .Item(myrowCounter, mycolumnCounter) = Server.CellPropertyRoutines.GetCellValue(myCurrentCell, myErrString)

                                                        .SetCellStyle(myrowCounter, mycolumnCounter, myMeasureStyle)
                                                        .SetUserData(myrowCounter, mycolumnCounter, myCurrentCell)
                                                        myrowCounter = myrowCounter + 1
                                                    Next
                                                End If

                                                mycolumnCounter = mycolumnCounter + 1
                                            Next

                                        Catch ex
                                            ' A failure outside the per-cell Try blocks in this
                                            ' fill is rethrown to the outer handler, which records
                                            ' it and ends the display.
                                            Throw
                                        End Try

                                    End If
                                End If
                        End Select
                    End If

                    'PART 2
                    If Not Me.QueryMeasures Is Nothing Then
                        ' Averages are computed after all cells have been decoded and counted, and
                        ' only for numeric measures. An empty cellset skips this, because the
                        ' block sits inside the non-empty branch.
                        For Each myCurrentMeasure1 In Me.QueryMeasures
                            If myCurrentMeasure1.IsNumeric Then
                                myCurrentMeasure1.MeasureAverageValueCalculate()
                            End If
                        Next
                    End If

                End If

                '14.07.2008
                If .Rows.Fixed > 0 AndAlso mvarFixedColumnCount > 0 Then
                    ' The top-left block of fixed rows and fixed columns, from (0,0) to
                    ' (Rows.Fixed-1, mvarFixedColumnCount-1), gets the row-header style. The style
                    ' is assigned only when the range's StyleNew does not already equal it.
                    Dim myrange As C1.Win.C1FlexGrid.CellRange
                    myrange = .GetCellRange(0, 0, .Rows.Fixed - 1, mvarFixedColumnCount - 1)
                    If Not myrange.StyleNew.Equals(myDataRowHeader) Then
                        myrange.Style = myDataRowHeader
                    End If
                End If

                myDescription = ""

                ' Sorting is switched off for this layout. Merging is set up by AllowMerge and
                ' then enabled on every fixed column and every fixed row, so header cells take
                ' part in merging.
                .AllowSorting = AllowSortingEnum.None

                '27.09.2010 - Fixing the merge when a band is used
                AllowMerge(MyGridControl)

                For mycolumnCounter = 0 To mvarFixedColumnCount - 1
                    .Cols(mycolumnCounter).AllowMerging = True
                Next

                For myrowCounter = 0 To .Rows.Fixed - 1
                    .Rows(myrowCounter).AllowMerging = True
                Next

            End With


            ' DisplayOptionsChanged is raised only when the whole display succeeds. On failure,
            ' the Catch raises ErrorReceived instead, with the stored error.
            OnPropertyChanged(PropertyEnum.DisplayOptionsChanged, Nothing)
        Catch ex
            ' Any exception not swallowed above ends the display here and is kept in mvarLastError
            ' with high severity and the source "QueryResult".
            mvarLastError = New ApplicationError(ErrorTypeEnum.ExecutionError, ErrorSeverityEnum.High, ex, "QueryResult")
            OnPropertyChanged(PropertyEnum.ErrorReceived, mvarLastError)
        End Try


        ' These steps run whether or not the display failed: both sum counters go back to 0 and
        ' the requested results mode is recorded.
        mvarSumRowCount = 0
        mvarSumColumnCount = 0

        mvarResultsMode = MyResultsModeEnum

        ' Ticks are 100-nanosecond units, so dividing the difference by 10,000,000 gives seconds.
        ' A difference of 25,000,000 ticks is 2.5 seconds.
        mvarQueryDisplayTime = (Now.Ticks() - mvarQueryDisplayTime) / 10000000

    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
