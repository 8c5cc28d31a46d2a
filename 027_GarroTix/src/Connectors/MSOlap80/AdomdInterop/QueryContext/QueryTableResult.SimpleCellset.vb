' Fills a C1FlexGrid with an ADOMD cellset. Column-axis member captions become header rows,
' row-axis member captions become header columns, and cell values fill the body beyond both header
' blocks. Each header member that has member properties on a non-measure level is wrapped in a
' CPTableMemberProperty and collected in the shared CPTableMemberProperties list. Data cells are
' matched to QueryMeasure objects, which count them and may supply a named grid style or a KPI
' image. Measures are reset and prepared before the fill and averaged after it, and the ADOMD
' Member or Cell objects are kept on the grid cells as user data.
#Region " Imports "

Imports Microsoft.AnalysisServices.AdomdClient

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CellPropertyRoutines
Imports GarroTix.Connectors.MSOlap80.ConfigParameters
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Common.AlphaImageList

Imports C1.Win.C1FlexGrid

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult

#Region " Display Cellset "

#Region " Simple Cellset Display "


        ''' <summary>
        ''' Shows the current cellset in the given grid, using the axis, count and cube fields
        ''' already held by this result. MyResultsModeEnum is only copied into mvarResultsMode at
        ''' the end. The KPI image lists matter only on the SQL Server 2000 path, and only when both
        ''' are non-null.
        ''' </summary>
        Protected Friend Overridable Sub DisplaySimpleCellset(ByRef _
            MyGridControl As C1FlexGrid, _
            Optional ByVal MyResultsModeEnum As GridResultsModeEnum = GridResultsModeEnum.From_Query, _
            Optional ByRef MyImageList16KPI As ImageList = Nothing, _
            Optional ByRef MyImageList32KPI As ImageList = Nothing)

            ' When the Excel test flag is set, the whole display goes to the Excel variant and
            ' this routine returns before the timer starts. None of the timing, error or mode
            ' fields below are touched on that path.
            If IsItExcelTest Then
                DisplaySimpleCellset_Excel(MyGridControl, MyResultsModeEnum, MyImageList16KPI, MyImageList32KPI)
                Exit Sub
            End If

            ' Start tick count for the display. It is turned into seconds after the Try block, so
            ' the measured time covers failed fills as well as successful ones.
            mvarQueryDisplayTime = Now.Ticks

            Try

                Dim RowIndex As Integer
                Dim ColumnIndex As Integer
                Dim RowColumnIndex As Integer
                Dim MyRowIndex As Integer
                Dim MyColumnIndex As Integer
                Dim CellObject As Cell
                ' Holds the first grid row used by the column-axis headers.
                Dim MyAxisFixedCol As Integer
                Dim MyRowHeaderMember As Microsoft.AnalysisServices.AdomdClient.Member
                Dim MyAxisPosition As Position
                Dim cellRg As C1.Win.C1FlexGrid.CellRange
                Dim MyQueryMesaure As QueryMeasure

                ' Forgets any remembered sort column, since the grid content is replaced and
                ' sorting is switched off at the end of the fill.
                mvarLastSortedCol = -1
                PrepareFastGrid(MyGridControl)

                ' Header and data styles are fetched once and reused for every cell. Column-axis
                ' captions get oRowStyle and row-axis captions get oColStyle, matching how the two
                ' header blocks are written below.
                Dim oRowStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                Dim oColStyle As C1.Win.C1FlexGrid.CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                Dim oDataStyle As C1.Win.C1FlexGrid.CellStyle = StyleData(MyGridControl, "DataStyle")

                Dim MyQueryMeasure As QueryMeasure

                ' The member-property list is rebuilt from scratch on each display, so entries
                ' from an earlier cellset never carry over.
                CPTableMemberProperties.Clear()
                With MyGridControl
                    ' Repainting stays off while the many cell writes happen. Both the success
                    ' path at the end and the Catch block turn it back on.
                    .Redraw = False

                    Call PrepareFastGridForDisplay(MyGridControl)

                    If Not mvarColumnAxis Is Nothing Then

                        ' Column-axis headers start at row GridRowNumberCorrection rather than row
                        ' 0. Each position fills one grid column from mvarFixedColumnCount onward,
                        ' and its members stack downward. With a correction of 0, a position with
                        ' members 2010 and Q1 writes 2010 in row 0 and Q1 in row 1 of that column.
                        MyAxisFixedCol = GridRowNumberCorrection

                        ' Caches the level of the last member whose properties were collected, so
                        ' the cube lookup runs again only when a member's level name differs from
                        ' the cached level's unique name.
                        Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                        ' A positive limit selects the truncating loop; zero or less writes
                        ' captions whole. The two loops are otherwise identical.
                        If TableRowHeaderLength > 0 Then

                            ColumnIndex = mvarFixedColumnCount

                            For Each MyAxisPosition In mvarColumnAxis.Positions

                                ' Each position restarts at the first column-axis header row.
                                RowIndex = 0 + MyAxisFixedCol

                                For Each MyRowHeaderMember In MyAxisPosition.Members

                                    ' Captions longer than the limit keep their first
                                    ' TableRowHeaderLength characters plus an ellipsis. With a
                                    ' limit of 10, 'North America Region' becomes 'North Amer...',
                                    ' while the untruncated Member object is still stored as user
                                    ' data.
                                    If MyRowHeaderMember.Caption.Length > TableRowHeaderLength Then
                                        .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption.Substring(0, System.Math.Min(TableRowHeaderLength, MyRowHeaderMember.Caption.Length)) & "..."
                                    Else
                                        .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption
                                    End If

                                    .SetCellStyle(RowIndex, ColumnIndex, oRowStyle)
                                    ' The ADOMD Member is kept on the header cell so it stays
                                    ' reachable from the grid cell after the caption text is
                                    ' shortened.
                                    .SetUserData(RowIndex, ColumnIndex, MyRowHeaderMember)

                                    ' Only members that carry member properties are considered; a
                                    ' null or empty collection skips the level lookup entirely.
                                    If Not MyRowHeaderMember.MemberProperties Is Nothing Then
                                        If MyRowHeaderMember.MemberProperties.Count > 0 Then

                                            If MyDimension Is Nothing Then
                                                MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                            Else
                                                ' String.Equals is an exact, case-sensitive
                                                ' comparison, so the cached level is reused only for
                                                ' an identical unique name.
                                                If MyDimension.UniqueName.Equals(MyRowHeaderMember.LevelName) = False Then
                                                    MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                                End If
                                            End If

                                            If Not MyDimension Is Nothing Then

                                                ' Measure-level members are skipped, as is any
                                                ' member whose level name the cube cannot resolve,
                                                ' where the lookup returns Nothing.
                                                If MyDimension.IsMeasureLevel = False Then

                                                    Dim MyCPTableMemberProperty As New CPTableMemberProperty(MyRowHeaderMember, MyDimension)

                                                    ' Extraction runs before the entry is added, so
                                                    ' every listed entry has already had
                                                    ' ExtractMemberProperty run on it.
                                                    MyCPTableMemberProperty.ExtractMemberProperty()

                                                    CPTableMemberProperties.Add(MyCPTableMemberProperty)

                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The next member of the same position goes one header row
                                    ' lower.
                                    RowIndex = RowIndex + 1
                                Next

                                ' The next position moves one grid column to the right.
                                ColumnIndex = ColumnIndex + 1
                            Next
                        Else
                            ' Same layout as the truncating loop, writing full captions.
                            ColumnIndex = mvarFixedColumnCount
                            For Each MyAxisPosition In mvarColumnAxis.Positions

                                RowIndex = 0 + MyAxisFixedCol

                                For Each MyRowHeaderMember In MyAxisPosition.Members

                                    .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption
                                    .SetCellStyle(RowIndex, ColumnIndex, oRowStyle)
                                    .SetUserData(RowIndex, ColumnIndex, MyRowHeaderMember)

                                    If Not MyRowHeaderMember.MemberProperties Is Nothing Then
                                        If MyRowHeaderMember.MemberProperties.Count > 0 Then

                                            If MyDimension Is Nothing Then
                                                MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                            Else
                                                If MyDimension.UniqueName.Equals(MyRowHeaderMember.LevelName) = False Then
                                                    MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                                End If
                                            End If

                                            If Not MyDimension Is Nothing Then

                                                If MyDimension.IsMeasureLevel = False Then

                                                    Dim MyCPTableMemberProperty As New CPTableMemberProperty(MyRowHeaderMember, MyDimension)

                                                    MyCPTableMemberProperty.ExtractMemberProperty()

                                                    CPTableMemberProperties.Add(MyCPTableMemberProperty)

                                                End If
                                            End If
                                        End If
                                    End If

                                    RowIndex = RowIndex + 1
                                Next

                                ColumnIndex = ColumnIndex + 1
                            Next
                        End If
                    End If

                    ' Row-axis headers mirror the column-axis block. Each position becomes one
                    ' grid row from mvarFixedRowCount downward, and its members spread across
                    ' columns starting at column 0. TableColumnHeaderLength is the truncation
                    ' limit and oColStyle the style.
                    If Not mvarRowAxis Is Nothing Then

                        ' A separate level cache for the row axis; the level last resolved while
                        ' writing column headers does not carry over.
                        Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

                        If TableColumnHeaderLength > 0 Then

                            RowIndex = mvarFixedRowCount

                            For Each MyAxisPosition In mvarRowAxis.Positions

                                ColumnIndex = 0
                                For Each MyRowHeaderMember In MyAxisPosition.Members

                                    If MyRowHeaderMember.Caption.Length > TableColumnHeaderLength Then
                                        ' For example, with a limit of 5, 'Germany' is written as
                                        ' 'Germa...'.
                                        .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption.Substring(0, System.Math.Min(TableColumnHeaderLength, MyRowHeaderMember.Caption.Length)) & "..."
                                    Else
                                        .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption
                                    End If

                                    .SetCellStyle(RowIndex, ColumnIndex, oColStyle)
                                    .SetUserData(RowIndex, ColumnIndex, MyRowHeaderMember)

                                    If Not MyRowHeaderMember.MemberProperties Is Nothing Then
                                        If MyRowHeaderMember.MemberProperties.Count > 0 Then

                                            If MyDimension Is Nothing Then
                                                MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                            Else
                                                If MyDimension.UniqueName.Equals(MyRowHeaderMember.LevelName) = False Then
                                                    MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                                End If
                                            End If

                                            If Not MyDimension Is Nothing Then

                                                If MyDimension.IsMeasureLevel = False Then

                                                    Dim MyCPTableMemberProperty As New CPTableMemberProperty(MyRowHeaderMember, MyDimension)

                                                    MyCPTableMemberProperty.ExtractMemberProperty()

                                                    CPTableMemberProperties.Add(MyCPTableMemberProperty)

                                                End If
                                            End If
                                        End If
                                    End If

                                    ' The next member of this row position moves one header column
                                    ' to the right.
                                    ColumnIndex = ColumnIndex + 1
                                Next

                                ' The next position moves one grid row down.
                                RowIndex = RowIndex + 1
                            Next
                        Else
                            RowIndex = mvarFixedRowCount
                            For Each MyAxisPosition In mvarRowAxis.Positions

                                ColumnIndex = 0
                                For Each MyRowHeaderMember In MyAxisPosition.Members
                                    .Item(RowIndex, ColumnIndex) = MyRowHeaderMember.Caption
                                    .SetCellStyle(RowIndex, ColumnIndex, oColStyle)
                                    .SetUserData(RowIndex, ColumnIndex, MyRowHeaderMember)

                                    If Not MyRowHeaderMember.MemberProperties Is Nothing Then
                                        If MyRowHeaderMember.MemberProperties.Count > 0 Then

                                            If MyDimension Is Nothing Then
                                                MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                            Else
                                                If MyDimension.UniqueName.Equals(MyRowHeaderMember.LevelName) = False Then
                                                    MyDimension = mvarSelectedCube.LevelFromUniqueName(MyRowHeaderMember.LevelName)
                                                End If
                                            End If

                                            If Not MyDimension Is Nothing Then

                                                If MyDimension.IsMeasureLevel = False Then

                                                    Dim MyCPTableMemberProperty As New CPTableMemberProperty(MyRowHeaderMember, MyDimension)

                                                    MyCPTableMemberProperty.ExtractMemberProperty()

                                                    CPTableMemberProperties.Add(MyCPTableMemberProperty)

                                                End If
                                            End If
                                        End If
                                    End If

                                    ColumnIndex = ColumnIndex + 1
                                Next

                                RowIndex = RowIndex + 1
                            Next
                        End If

                        ' Once both header blocks exist, the last fixed row is labelled with each
                        ' row-header column's hierarchy name. The name is taken from the member
                        ' shown in the first data row of that column.
                        If FixedColumnCount > 0 AndAlso FixedRowCount > 0 Then

                            Dim MyMemberUniqueName As String = ""
                            ' .Rows.Fixed is the index of the first non-fixed row, which holds the
                            ' first row-axis position's members. The guard needs at least one
                            ' fixed row and one fixed column.
                            If Not .Rows Is Nothing AndAlso .Rows.Fixed >= 1 AndAlso Not .Cols Is Nothing AndAlso .Cols.Fixed > 0 Then
                                For RowColumnIndex = 0 To .Cols.Fixed - 1
                                    ' Only cells whose user data is exactly an ADOMD Member are
                                    ' used. A blank cell or any other object leaves that corner
                                    ' cell unchanged.
                                    If Not .GetUserData(.Rows.Fixed, RowColumnIndex) Is Nothing AndAlso .GetUserData(.Rows.Fixed, RowColumnIndex).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                        Dim MyMember As Microsoft.AnalysisServices.AdomdClient.Member = .GetUserData(.Rows.Fixed, RowColumnIndex)
                                        MyMemberUniqueName = mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember)
                                        ' Brackets are stripped for display, so
                                        ' '[Customer].[Geography]' becomes 'Customer.Geography'
                                        ' before any truncation is applied.
                                        MyMemberUniqueName = Replace(MyMemberUniqueName, "[", "")
                                        MyMemberUniqueName = Replace(MyMemberUniqueName, "]", "")

                                        If TableColumnHeaderLength > 0 Then
                                            If MyMemberUniqueName.Length > TableColumnHeaderLength Then
                                                MyMemberUniqueName = MyMemberUniqueName.Substring(0, System.Math.Min(TableColumnHeaderLength, MyMemberUniqueName.Length)) & "..."
                                            End If
                                        End If
                                        .Item(.Rows.Fixed - 1, RowColumnIndex) = MyMemberUniqueName
                                        ' The corner cell's user data is the hierarchy object
                                        ' resolved from the original bracketed unique name, not
                                        ' from the display text.
                                        .SetUserData(.Rows.Fixed - 1, RowColumnIndex, mvarSelectedCube.HeirarchyFromUniqueName(mvarSelectedCube.GetParentHeirarchyUniqueName(MyMember)))
                                    End If
                                Next
                            End If

                        End If
                    End If

                    ' The cell property to show is chosen once for the whole cellset and passed to
                    ' every GetCellValue call below.
                    Dim MyCellProperty As String = GetCellPropertyToDisplay(mvarCellSet)

                    MyQueryMesaure = Nothing

                    ' Each measure's counts are zeroed and the measures prepared before any cell
                    ' is read. The fill loops below increment these counts, and averaging happens
                    ' only after all of them finish.
                    If Not QueryMeasures Is Nothing AndAlso QueryMeasures.Count > 0 Then
                        For Each MyQueryMesaure In QueryMeasures
                            MyQueryMesaure.ResetCellCount()
                        Next
                        MeasuresPrepare()
                    End If

                    ' A cellset with no axes is a single value, written at grid cell 0,0 with no
                    ' headers and no style set.
                    If mvarCellSet.Axes.Count = 0 Then
                        .Item(0, 0) = GetCellValue(mvarCellSet(0), MyCellProperty)
                    ElseIf mvarCellSet.Axes.Count = 1 Then
                        ' With one axis, the cell is fetched by column ordinal only. Each pass of
                        ' the row loop therefore reads cells from ordinal 0 up to mvarColumnCount
                        ' - 1.
                        RowIndex = mvarFixedRowCount
                        For MyRowIndex = 0 To mvarRowCount - 1
                            ColumnIndex = mvarFixedColumnCount
                            For MyColumnIndex = 0 To mvarColumnCount - 1

                                CellObject = mvarCellSet(MyColumnIndex)
                                .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)

                                ' The measure for a cell is looked up by its grid row and column.
                                MyQueryMesaure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)

                                If Not CellObject Is Nothing AndAlso Not CellObject.Value Is Nothing Then

                                    If Not MyQueryMesaure Is Nothing Then
                                        MyQueryMesaure.PrepareMeasureDataType(CellObject)
                                    End If

                                End If

                                ' Here the count grows for every cell position that maps to a
                                ' measure, empty or not. The data type is prepared only from
                                ' non-empty values.
                                If MyQueryMesaure Is Nothing = False Then
                                    MyQueryMesaure.IncreaseTrueCellCount()
                                End If

                                .SetCellStyle(RowIndex, ColumnIndex, oDataStyle)
                                .SetUserData(RowIndex, ColumnIndex, CellObject)

                                ColumnIndex = ColumnIndex + 1
                            Next
                            RowIndex = RowIndex + 1
                        Next
                    Else
                        ' With two or more axes, the fill depends on the cube's server type. A
                        ' server type not listed in any Case leaves the data area unfilled.
                        Select Case mvarSelectedCube.ServerType

                            Case OlapServerType.SQLSERVER_2005, OlapServerType.ESSBASE_SERVER, OlapServerType.PALO, OlapServerType.ESSBASE_SERVER_9

                                ' Row-major fill. Grid cell (mvarFixedRowCount + r,
                                ' mvarFixedColumnCount + c) receives Cells(c, r), so cells are
                                ' addressed column ordinal first.
                                RowIndex = mvarFixedRowCount
                                For MyRowIndex = 0 To mvarRowCount - 1
                                    ColumnIndex = mvarFixedColumnCount
                                    For MyColumnIndex = 0 To mvarColumnCount - 1

                                        ' Style choice per cell, in order: start with the plain
                                        ' data style. Use a grid style named
                                        ' '<caption>_MeasureStyle' if it exists, e.g.
                                        ' 'Sales_MeasureStyle' for measure 'Sales'. Then, for a
                                        ' numeric value the measure accepts, use GetMeasureStyle.
                                        ' For an empty value on a measure with exceptions that
                                        ' keeps empty cells, use '<caption>_MINIMUM' if present.
                                        Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle = oDataStyle

                                        CellObject = CellSet.Cells(MyColumnIndex, MyRowIndex)
                                        .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)

                                        If Not CellObject Is Nothing Then

                                            MyQueryMesaure = Nothing
                                            MyQueryMesaure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)

                                            If Not MyQueryMesaure Is Nothing Then

                                                If Not .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                    MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle")
                                                End If

                                                ' Counted before the value check, so empty cells
                                                ' mapped to a measure are counted too; a null Cell
                                                ' object is not counted.
                                                MyQueryMesaure.IncreaseTrueCellCount()

                                                If Not CellObject.Value Is Nothing Then
                                                    MyQueryMesaure.PrepareMeasureDataType(CellObject)
                                                    If MyQueryMesaure.IsNumeric Then
                                                        ' All checks must pass: a numeric measure, a value
                                                        ' that is numeric itself, and acceptance by
                                                        ' Applayable. Otherwise the measure style chosen
                                                        ' above stays.
                                                        If IsNumeric(CellObject.Value) AndAlso MyQueryMesaure.Applayable(CellObject.Value) Then
                                                            MyCellStyle = GetMeasureStyle(MyGridControl, MyQueryMesaure, CellObject.Value)
                                                        End If
                                                    End If
                                                Else
                                                    ' An empty value switches to the minimum style only
                                                    ' when exceptions are defined and empty cells are
                                                    ' not excluded for this measure.
                                                    If MyQueryMesaure.IsExceptionDefined AndAlso MyQueryMesaure.ExcludeEmptyCells = False Then
                                                        If Not .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                            MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM")
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        End If

                                        .SetCellStyle(RowIndex, ColumnIndex, MyCellStyle)
                                        .SetUserData(RowIndex, ColumnIndex, CellObject)

                                        ColumnIndex = ColumnIndex + 1
                                    Next
                                    RowIndex = RowIndex + 1
                                Next

                            Case OlapServerType.SQLSERVER_2000

                                ' The KPI path runs only when KPIs are defined and both image
                                ' lists were supplied; images are taken from the 32-pixel list.
                                ' Otherwise the plain fill below is used.
                                If IsKPIdefined AndAlso Not (MyImageList16KPI Is Nothing OrElse MyImageList32KPI Is Nothing) Then
                                    RowIndex = mvarFixedRowCount
                                    For MyRowIndex = 0 To mvarRowCount - 1
                                        ColumnIndex = mvarFixedColumnCount
                                        For MyColumnIndex = 0 To mvarColumnCount - 1

                                            Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle = oDataStyle

                                            CellObject = CellSet.Cells(MyColumnIndex, MyRowIndex)
                                            .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)

                                            If Not CellObject Is Nothing Then

                                                MyQueryMesaure = Nothing
                                                MyQueryMesaure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)

                                                If Not MyQueryMesaure Is Nothing Then

                                                    If Not .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                        MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle")
                                                    End If

                                                    MyQueryMesaure.IncreaseTrueCellCount()

                                                    If Not CellObject.Value Is Nothing Then
                                                        MyQueryMesaure.PrepareMeasureDataType(CellObject)

                                                        If MyQueryMesaure.IsNumeric Then

                                                            If Not MyQueryMesaure.KPI Is Nothing Then
                                                                ' For a KPI status or trend measure, the value is
                                                                ' mapped to an image index. An index of -1 means no
                                                                ' image matches, and then the raw value is written,
                                                                ' replacing the text from GetCellValue.
                                                                If True = MyQueryMesaure.IsKPIStatus Then
                                                                    Dim StatusIndex As Integer = GetStatusIndex32(MyQueryMesaure.KPI, CellObject.Value)
                                                                    If StatusIndex <> -1 Then
                                                                        .Item(RowIndex, ColumnIndex) = ""
                                                                        ' A matching image replaces the text: the cell is
                                                                        ' blanked, the image from the 32-pixel list is set,
                                                                        ' and it is centred through the cell's style.
                                                                        .SetCellImage(RowIndex, ColumnIndex, MyImageList32KPI.Images.Item(StatusIndex))
                                                                        MyCellStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter
                                                                    Else
                                                                        .Item(RowIndex, ColumnIndex) = CellObject.Value
                                                                    End If

                                                                ElseIf True = MyQueryMesaure.IsKPITrend Then

                                                                    Dim TrendIndex As Integer = GetTrendIndex32(MyQueryMesaure.KPI, CellObject.Value)
                                                                    If TrendIndex <> -1 Then
                                                                        .Item(RowIndex, ColumnIndex) = ""
                                                                        .SetCellImage(RowIndex, ColumnIndex, MyImageList32KPI.Images.Item(TrendIndex))

                                                                        MyCellStyle.ImageAlign = C1.Win.C1FlexGrid.ImageAlignEnum.CenterCenter

                                                                    Else
                                                                        .Item(RowIndex, ColumnIndex) = CellObject.Value
                                                                    End If
                                                                Else
                                                                    ' A KPI measure that is neither status nor trend
                                                                    ' shows the raw value, overwriting the GetCellValue
                                                                    ' text.
                                                                    .Item(RowIndex, ColumnIndex) = CellObject.Value
                                                                End If
                                                            Else
                                                                ' Without a KPI, the same exception-style rule as
                                                                ' the other paths applies.
                                                                If MyQueryMesaure.IsNumeric Then
                                                                    If IsNumeric(CellObject.Value) AndAlso MyQueryMesaure.Applayable(CellObject.Value) Then
                                                                        MyCellStyle = GetMeasureStyle(MyGridControl, MyQueryMesaure, CellObject.Value)
                                                                    End If
                                                                End If
                                                            End If
                                                        End If
                                                    Else
                                                        If MyQueryMesaure.IsExceptionDefined AndAlso MyQueryMesaure.ExcludeEmptyCells = False Then
                                                            If Not .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM")
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If

                                            .SetCellStyle(RowIndex, ColumnIndex, MyCellStyle)
                                            .SetUserData(RowIndex, ColumnIndex, CellObject)

                                            ColumnIndex = ColumnIndex + 1
                                        Next
                                        RowIndex = RowIndex + 1
                                    Next

                                Else

                                    ' When measures sit on an axis, the row-major fill with a
                                    ' per-cell measure lookup is used. Without a measures axis,
                                    ' the fill switches to the column-major loop below.
                                    If Not MeasuresAxisPosition = QueryAxisPositionEnum.None Then

                                        RowIndex = mvarFixedRowCount
                                        For MyRowIndex = 0 To mvarRowCount - 1
                                            ColumnIndex = mvarFixedColumnCount
                                            For MyColumnIndex = 0 To mvarColumnCount - 1

                                                Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle = oDataStyle

                                                CellObject = CellSet.Cells(MyColumnIndex, MyRowIndex)
                                                .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)

                                                If Not CellObject Is Nothing Then

                                                    MyQueryMesaure = Nothing

                                                    MyQueryMesaure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)

                                                    If Not MyQueryMesaure Is Nothing Then
                                                        If Not .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                            MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle")
                                                        End If

                                                        MyQueryMesaure.IncreaseTrueCellCount()

                                                        If Not CellObject.Value Is Nothing Then
                                                            MyQueryMesaure.PrepareMeasureDataType(CellObject)
                                                            If MyQueryMesaure.IsNumeric Then
                                                                If IsNumeric(CellObject.Value) AndAlso MyQueryMesaure.Applayable(CellObject.Value) Then
                                                                    MyCellStyle = GetMeasureStyle(MyGridControl, MyQueryMesaure, CellObject.Value)
                                                                End If
                                                            End If
                                                        Else
                                                            If MyQueryMesaure.IsExceptionDefined AndAlso MyQueryMesaure.ExcludeEmptyCells = False Then
                                                                If Not .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                    MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM")
                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                                .SetCellStyle(RowIndex, ColumnIndex, MyCellStyle)
                                                .SetUserData(RowIndex, ColumnIndex, CellObject)

                                                ColumnIndex = ColumnIndex + 1
                                            Next
                                            RowIndex = RowIndex + 1
                                        Next
                                    Else

                                        ' Column-major fill. The measure is looked up once per
                                        ' column at the first data row and applied to every row of
                                        ' that column, so each column is treated as belonging to a
                                        ' single measure.
                                        ColumnIndex = mvarFixedColumnCount
                                        For MyColumnIndex = 0 To mvarColumnCount - 1

                                            Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle = oDataStyle

                                            ' RowIndex returns to the first data row for every
                                            ' column.
                                            RowIndex = mvarFixedRowCount
                                            MyQueryMesaure = Nothing

                                            MyQueryMesaure = GetFastQueryMeasure(MyGridControl, RowIndex, ColumnIndex)
                                            If Not MyQueryMesaure Is Nothing Then
                                                If Not .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle") Is Nothing Then
                                                    MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MeasureStyle")
                                                End If
                                            End If


                                            ' The style found for this column is kept so that
                                            ' each row of the column starts from it.
                                            Dim MyColumnStyle As C1.Win.C1FlexGrid.CellStyle = MyCellStyle

                                            If Not MyQueryMesaure Is Nothing Then

                                                For MyRowIndex = 0 To mvarRowCount - 1

                                                    ' Each row starts again from the column's style, so
                                                    ' an exception or measure style picked for one row
                                                    ' does not leak into the next.
                                                    MyCellStyle = MyColumnStyle

                                                    CellObject = CellSet.Cells(MyColumnIndex, MyRowIndex)
                                                    .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)

                                                    If Not CellObject Is Nothing Then

                                                        MyQueryMesaure.IncreaseTrueCellCount()

                                                        If Not CellObject.Value Is Nothing Then
                                                            MyQueryMesaure.PrepareMeasureDataType(CellObject)
                                                            If MyQueryMesaure.IsNumeric Then
                                                                If IsNumeric(CellObject.Value) AndAlso MyQueryMesaure.Applayable(CellObject.Value) Then
                                                                    MyCellStyle = GetMeasureStyle(MyGridControl, MyQueryMesaure, CellObject.Value)
                                                                End If
                                                            End If
                                                        Else
                                                            If MyQueryMesaure.IsExceptionDefined AndAlso MyQueryMesaure.ExcludeEmptyCells = False Then
                                                                If Not .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM") Is Nothing Then
                                                                    MyCellStyle = .Styles(MyQueryMesaure.MeasureCaption & "_MINIMUM")
                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    .SetCellStyle(RowIndex, ColumnIndex, MyCellStyle)
                                                    .SetUserData(RowIndex, ColumnIndex, CellObject)

                                                    RowIndex = RowIndex + 1

                                                Next
                                            Else

                                                ' A column with no measure gets the column style on
                                                ' every row, with no counting and no type
                                                ' preparation.
                                                For MyRowIndex = 0 To mvarRowCount - 1

                                                    CellObject = CellSet.Cells(MyColumnIndex, MyRowIndex)
                                                    .Item(RowIndex, ColumnIndex) = GetCellValue(CellObject, MyCellProperty)
                                                    .SetCellStyle(RowIndex, ColumnIndex, MyCellStyle)
                                                    .SetUserData(RowIndex, ColumnIndex, CellObject)

                                                    RowIndex = RowIndex + 1

                                                Next
                                            End If

                                            ' Next data column.
                                            ColumnIndex = ColumnIndex + 1
                                        Next
                                    End If
                                End If

                        End Select
                    End If

                    ' Averages are computed for measures whose IsNumeric is set, only after every
                    ' fill path has finished its counting.
                    If Not QueryMeasures Is Nothing Then
                        For Each MyQueryMeasure In QueryMeasures
                            If MyQueryMeasure.IsNumeric Then
                                MyQueryMeasure.MeasureAverageValueCalculate()
                            End If
                        Next
                    End If

                    ' The top-left block, where fixed rows meet fixed columns, gets the header row
                    ' style. The comparison skips reassignment when the style already matches.
                    If .Rows.Fixed > 0 AndAlso .Cols.Fixed > 0 Then
                        cellRg = .GetCellRange(0, 0, .Rows.Fixed - 1, .Cols.Fixed - 1)
                        If cellRg.StyleNew.Equals(oRowStyle) = False Then
                            cellRg.Style = oRowStyle
                        End If
                    End If

                    ' Sorting is disabled and merging is limited to fixed cells. Equal adjacent
                    ' header captions, such as one year repeated over its quarters, then merge
                    ' into one header cell.
                    .AllowSorting = C1.Win.C1FlexGrid.AllowSortingEnum.None
                    .AllowMerging = AllowMergingEnum.Fixed

                    ' Each fixed column and fixed row must also opt in to merging; data cells are
                    ' never merged.
                    For RowColumnIndex = 0 To .Cols.Fixed - 1
                        .Cols(RowColumnIndex).AllowMerging = True
                    Next

                    For RowColumnIndex = 0 To .Rows.Fixed - 1
                        .Rows(RowColumnIndex).AllowMerging = True
                    Next

                    ' On success, drawing resumes only after the grid fill and layout have completed.
                    .Redraw = True

                End With

            Catch ex As Exception

                ' Drawing is restored on failure too, so a half-filled grid still repaints. The
                ' guard covers a grid passed in as Nothing.
                If Not MyGridControl Is Nothing Then
                    MyGridControl.Redraw = True
                End If

                ' The error is stored as a severe grid-display error and announced through a
                ' LastError property change instead of being rethrown, so the caller sees a normal
                ' return.
                mvarLastError = New ApplicationError(ErrorTypeEnum.GridDisplay_Error, ErrorSeverityEnum.Severe, ex, "QueryResult")
                Me.OnPropertyChanged(QueryResult.PropertyEnum.LastError, mvarLastError)

            End Try

            ' These lines run after both success and failure: the sum counts are zeroed and the
            ' requested results mode is recorded.
            mvarSumRowCount = 0
            mvarSumColumnCount = 0
            mvarResultsMode = MyResultsModeEnum

            ' Ticks are 100-nanosecond units, so dividing by 10,000,000 gives seconds. For
            ' example, 25,000,000 elapsed ticks give 2.5 before conversion to the field's type.
            mvarQueryDisplayTime = (Now.Ticks - mvarQueryDisplayTime) / 10000000

        End Sub

#End Region



#End Region

    End Class
End Namespace
