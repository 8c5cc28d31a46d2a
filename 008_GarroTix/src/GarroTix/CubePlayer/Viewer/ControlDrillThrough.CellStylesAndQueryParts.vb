' Formats a C1FlexGrid of query results and lets the user rework the measures of the query behind
' it. Named cell styles are created once per grid and reused by name. Summary routines write a
' title into the fixed columns of the last row, and totals or averages of numeric data columns
' into a summary row, or clear that row. MeasuresInCOLSRedataTableX stores each numeric cell in
' its user data and MeasuresInCOLSRedataTable writes those values back, so the first must run
' before the second. OnOrganizeMembers rewrites the RETURN clause of varAction.MDX through
' FindReturnClause and re-runs the query.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Common
Imports System.Threading.Thread
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.CubesPlayer
Imports GarroTix.Controls.ControlBase

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class ControlDrillThrough
        Inherits SuperHeaderControl


        ''' <summary>
        ''' Row limit passed as the second argument to ExecuteQuery each time OnOrganizeMembers
        ''' re-runs the query.
        ''' </summary>
        Public MaxNUDnumber As Integer

        ''' <summary>
        ''' One-shot gate for OriginalWherePart: a set is stored only while this is True, and
        ''' storing it turns it back to False.
        ''' </summary>
        Private bXX As Boolean
        ''' <summary>
        ''' Backing value of OriginalWherePart, handed to the organize dialog as its original
        ''' filter.
        ''' </summary>
        Private mvarOriginalWherePart As String
        ''' <summary>
        ''' Backing value of LastReturnStatement: the text after RETURN most recently appended by
        ''' OnOrganizeMembers, or empty once that clause is removed.
        ''' </summary>
        Private mvarLastReturnStatement As String

        'Extra codeing for Style
#Region "Styles"
        ''' <summary>
        ''' Returns the grid's style of this name if one exists, otherwise creates it bold on light
        ''' yellow and right-aligned. An existing style is returned untouched, so these settings
        ''' apply only the first time a name is used on a grid; the same pattern holds for every
        ''' style builder below.
        ''' </summary>
        Private Function StyleRight(ByRef MyGridControl As C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                Return (MyGridControl.Styles.Item(StyleName))
            Else
                StyleRight = MyGridControl.Styles.Add(StyleName)
                StyleRight.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Bold)
                StyleRight.BackColor = Color.LightYellow
                StyleRight.ForeColor = Color.Black
                StyleRight.TextAlign = TextAlignEnum.RightCenter
            End If
        End Function
        ''' <summary>
        ''' Bold white on steel blue, right-aligned, created only when the name is new to the grid.
        ''' </summary>
        Private Function StyleRightBottom(ByRef MyGridControl As C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                Return (MyGridControl.Styles.Item(StyleName))
            Else
                StyleRightBottom = MyGridControl.Styles.Add(StyleName)
                StyleRightBottom.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Bold)
                StyleRightBottom.BackColor = Color.SteelBlue
                StyleRightBottom.ForeColor = Color.White
                StyleRightBottom.TextAlign = TextAlignEnum.RightCenter
            End If
        End Function

        ''' <summary>
        ''' Regular-weight white on steel blue, centered, built the first time the name is
        ''' requested.
        ''' </summary>
        Private Function StyleFixedExtraRow(ByRef MyGridControl As C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                Return (MyGridControl.Styles.Item(StyleName))
            Else
                StyleFixedExtraRow = MyGridControl.Styles.Add(StyleName)
                StyleFixedExtraRow.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                StyleFixedExtraRow.BackColor = Color.SteelBlue
                StyleFixedExtraRow.ForeColor = Color.White
                StyleFixedExtraRow.TextAlign = TextAlignEnum.CenterCenter
            End If
        End Function

        ''' <summary>
        ''' Same colors and centering as StyleFixedExtraRow, but with wrapping on and trimming off
        ''' so long header text breaks over lines instead of being cut.
        ''' </summary>
        Private Function StyleFixedExtraCol(ByRef MyGridControl As C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                Return (MyGridControl.Styles.Item(StyleName))
            Else
                StyleFixedExtraCol = MyGridControl.Styles.Add(StyleName)
                StyleFixedExtraCol.Font = New System.Drawing.Font(MyGridControl.Font, FontStyle.Regular)
                StyleFixedExtraCol.BackColor = Color.SteelBlue
                StyleFixedExtraCol.ForeColor = Color.White
                StyleFixedExtraCol.TextAlign = TextAlignEnum.CenterCenter
                StyleFixedExtraCol.Trimming = StringTrimming.None
                StyleFixedExtraCol.WordWrap = True
            End If
        End Function

        ''' <summary>
        ''' White, right-aligned data style; its font is built from GridQueryResults.Font whichever
        ''' grid is passed in.
        ''' </summary>
        Private Function StyleData(ByRef MyGridControl As C1FlexGrid, ByVal StyleName As String) As CellStyle
            If Not MyGridControl.Styles.Item(StyleName) Is Nothing Then
                Return (MyGridControl.Styles.Item(StyleName))
            Else
                StyleData = MyGridControl.Styles.Add(StyleName)
                StyleData.Font = New System.Drawing.Font(GridQueryResults.Font, FontStyle.Regular)
                StyleData.BackColor = Color.White
                StyleData.ForeColor = SystemColors.ControlText
                StyleData.TextAlign = TextAlignEnum.RightCenter
            End If
        End Function

#End Region

        ''' <summary>
        ''' Writes the same title into every fixed column of the grid's last row and styles each
        ''' cell. Identical adjacent texts plus AllowMerging on the row let the grid show them as
        ''' one spanning cell; with zero fixed columns nothing is written but merging is still
        ''' turned on.
        ''' </summary>
        Private Sub MeasuresInCOLSsetFixedCols(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal MyTitleOperation As String)
            ' deklaracija varijablu
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Try
                'first row
                MyRow = ThisGrid.Rows.Count - 1
                For MyColumn = 0 To mvarFixedColumnCount - 1
                    ThisGrid.Item(MyRow, MyColumn) = MyTitleOperation
                    ThisGrid.SetCellStyle(MyRow, MyColumn, MyStyle)
                    ' Rows only grow: a row shorter than the font height plus two is raised to it,
                    ' and a taller row is left alone.
                    If MyStyle.Font.Height + 2 > ThisGrid.Rows(MyRow).Height Then
                        ThisGrid.Rows(MyRow).Height = MyStyle.Font.Height + 2
                    End If
                Next
                ThisGrid.Rows(MyRow).AllowMerging = True
            Catch ex As Exception
                ' Failures are reported through ErrorMessage and swallowed, so callers carry on
                ' with a partly filled row.
                ErrorMessage("MeasuresinCOLSSetFixedCols", ex.Message, " ")
            End Try
        End Sub

        ' ----------------------------------------------------------------------------
        ' IsNumeric criteria for Measuremetns in column  
        ' ----------------------------------------------------------------------------
#Region "IsNumeric criteria"
        ''' <summary>
        ''' Decides by exact type identity whether a column can be summed. Boolean, String and
        ''' DateTime are rejected explicitly; the listed integer, unsigned and floating types return
        ''' True. Any other type, such as Nullable(Of Double) or Object, falls through to False, so
        ''' such columns are skipped by the routines below. Inside this class this property takes
        ''' precedence over the Visual Basic IsNumeric function.
        ''' </summary>
        Private ReadOnly Property IsNumeric(ByVal mvarMeasureDataType As Type) As Boolean
            Get
                If mvarMeasureDataType Is GetType(Boolean) Then
                    Return False
                End If
                'Consider a string to be Nonnumeric
                If mvarMeasureDataType Is GetType(String) Then
                    Return False
                End If
                'Consider a date to be Nonnumeric
                If mvarMeasureDataType Is GetType(DateTime) Then
                    Return False
                End If
                'Consider a double to be Numeric
                If mvarMeasureDataType Is GetType(Double) Then
                    Return True
                End If
                'Consider a Decimal to be Numeric
                If mvarMeasureDataType Is GetType(Decimal) Then
                    Return True
                End If
                'Consider a Single to be Numeric
                If mvarMeasureDataType Is GetType(Single) Then
                    Return True
                End If

                'Consider a short to be Numeric
                If mvarMeasureDataType Is GetType(Short) Then
                    Return True
                End If

                'Consider a integer to be Numeric
                If mvarMeasureDataType Is GetType(Integer) Then
                    Return True
                End If

                'Consider a long to be Numeric
                If mvarMeasureDataType Is GetType(Long) Then
                    Return True
                End If

                'Consider an unsigned integer to be Numeric
                If mvarMeasureDataType Is GetType(UInt16) Then
                    Return True
                End If

                'Consider an unsigned integer to be Numeric
                If mvarMeasureDataType Is GetType(UInt32) Then
                    Return True
                End If
                'Consider an unsigned integer to be Numeric

                If mvarMeasureDataType Is GetType(UInt64) Then
                    Return True
                End If
                'Consider a byte to be Numeric

                If mvarMeasureDataType Is GetType(Byte) Then
                    Return True
                End If


                'Consider a signed byte to be Numeric
                If mvarMeasureDataType Is GetType(SByte) Then
                    Return True
                End If
                Return False
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Fills the summary row at index mvarRowCount + mvarFixedRowCount - 2 (row 9 for 10 and 1)
        ''' for each numeric data column. TipOperacije picks the result: SUM writes the total, AVG
        ''' the total over counted rows, PSER a 1 shown as a percentage, NORM an empty cell; any
        ''' other value leaves the cell and its style untouched.
        ''' </summary>
        Private Sub MeasuresInCOLSdataBottom(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            ' deklaracija varijablu 
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Dim MyTotalAllRows As Integer = 0

            ' Stays 0 throughout, so the difference taken below is each cell's own value.
            Dim MyValuePrev As Double = 0
            Dim MyValueCurr As Double = 0
            Dim MyValueNextCol As Double = 0
            ' Counts rows visited in the current column, empty ones included, and serves as the
            ' AVG divisor.
            Dim CisloRedaka As Integer = 0

            ' Set once any row of the column is visited; if the row range is empty it stays False
            ' and only the style is applied.
            Dim bFirstFieldAt As Boolean = False
            'deklaracija za if
            Dim MyNumValid As Boolean
            Dim MyValueInCellOK As Double
            Dim nTotalSum As Double = 0

            CisloRedaka = 0
            bFirstFieldAt = False
            Try
                ' Data columns only: the first mvarFixedColumnCount and the last
                ' mvarSumColumnCount columns are excluded.
                For MyColumn = mvarFixedColumnCount To (ThisGrid.Cols.Count - mvarSumColumnCount) - 1
                    If Not IsNumeric(ThisGrid.Cols.Item(MyColumn).DataType) Then Continue For ' <--
                    MyValueInCellOK = 0
                    nTotalSum = 0
                    bFirstFieldAt = False
                    CisloRedaka = 0
                    ' Row 0 is skipped as the header, and the last mvarSumRowCount rows are left
                    ' out of the total.
                    For MyRow = 1 To (ThisGrid.Rows.Count) - mvarSumRowCount - 1
                        Dim tpcell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        Dim tmppm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                        MyNumValid = Not (ThisGrid.Item(MyRow, MyColumn) Is Nothing)                ' <-- da li je parsabilna, je li null

                        If MyNumValid Then
                            Try
                                MyValueInCellOK = CType(ThisGrid.Item(MyRow, MyColumn), Double)
                            Catch ex As Exception
                                ' A value that will not convert to Double ends the column's scan;
                                ' the total keeps what earlier rows added and the failing row is
                                ' not counted.
                                bFirstFieldAt = True
                                Exit For
                            End Try
                            MyValueCurr = MyValueInCellOK - MyValuePrev
                            nTotalSum = nTotalSum + MyValueCurr
                            CisloRedaka = CisloRedaka + 1
                            bFirstFieldAt = True
                        Else
                            bFirstFieldAt = True
                            ' Empty cells add nothing but still count, so values 10, empty, 20
                            ' give SUM 30 and AVG 30 / 3 = 10.
                            CisloRedaka = CisloRedaka + 1
                        End If
                    Next
                    ' end za cell
                    If bFirstFieldAt Then
                        If TipOperacije = "SUM" Then
                            ThisGrid.Item(mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn) = nTotalSum
                            SetOnlyCellStyle(ThisGrid, Nothing, mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle, StringFormat)
                        ElseIf TipOperacije = "AVG" Then
                            ' With no counted rows the cell keeps its old value and is only
                            ' restyled.
                            If CisloRedaka > 0 Then
                                nTotalSum = nTotalSum / CisloRedaka
                                ThisGrid.Item(mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn) = nTotalSum
                            End If
                            SetOnlyCellStyle(ThisGrid, Nothing, mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle, StringFormat)
                        ElseIf TipOperacije = "PSER" Then
                            ThisGrid.Item(mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn) = 1
                            ' The format is set on the passed style object itself, so every cell
                            ' using MyStyle then shows as a percentage and 1 displays as 100.00%.
                            ' This branch applies MyStyle directly rather than the per-column
                            ' style from SetOnlyCellStyle.
                            MyStyle.Format = "0.00%"
                            ThisGrid.SetCellStyle(mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle)
                            If MyStyle.Font.Height + 2 > ThisGrid.Rows(mvarRowCount - 1 + mvarFixedRowCount - 1).Height Then
                                ThisGrid.Rows(mvarRowCount - 1 + mvarFixedRowCount - 1).Height = MyStyle.Font.Height + 2
                            End If

                        ElseIf TipOperacije = "NORM" Then
                            ThisGrid.Item(mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn) = Nothing
                            SetOnlyCellStyle(ThisGrid, Nothing, mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle, StringFormat)
                        End If

                    Else
                        ' No rows were visited, so the summary cell keeps its content and only
                        ' gets the per-column style.
                        SetOnlyCellStyle(ThisGrid, Nothing, mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle, StringFormat)
                    End If

                    ' end za col
                Next

                ' end za function
            Catch ex As Exception
                ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
            End Try
        End Sub

        ''' <summary>
        ''' Converts every numeric column from the first data column to the last, sum columns
        ''' included, to Double values and copies each into the cell's user data for
        ''' MeasuresInCOLSRedataTable to read back. Empty cells get Nothing as user data. A cell
        ''' that fails to convert stops that column, leaving the rows below it and their user data
        ''' as they were.
        ''' </summary>
        Private Sub MeasuresInCOLSRedataTableX(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            ' deklaracija varijablu 
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Dim MyTotalAllRows As Integer = 0
            Dim MyValuePrev As Double = 0
            Dim MyValueCurr As Double = 0
            Dim MyValueNextCol As Double = 0
            'deklaracija za if
            Dim MyNumValid As Boolean
            Dim MyValueInCellOK As Double
            Dim nTotalSum As Double = 0

            Try
                For MyColumn = mvarFixedColumnCount To ThisGrid.Cols.Count - 1
                    If Not IsNumeric(ThisGrid.Cols.Item(MyColumn).DataType) Then Continue For  ' <--  

                    MyValueInCellOK = 0
                    nTotalSum = 0
                    ' Thousands separators, with decimals shown only when present;
                    ' MeasuresInCOLSRedataTable sets the same format again.
                    ThisGrid.Cols.Item(MyColumn).Format = "#,###.###################"
                    For MyRow = 1 To (ThisGrid.Rows.Count) - mvarSumRowCount - 1
                        Dim tpcell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        Dim tmppm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                        MyNumValid = Not (ThisGrid.Item(MyRow, MyColumn) Is Nothing)

                        If MyNumValid Then
                            Try
                                MyValueInCellOK = CType(ThisGrid.Item(MyRow, MyColumn), Double)
                            Catch ex As Exception
                                Exit For
                            End Try

                            ' The cell is rewritten as the converted Double and the same value is
                            ' kept as user data.
                            ThisGrid.Item(MyRow, MyColumn) = MyValueInCellOK
                            ThisGrid.SetUserData(MyRow, MyColumn, MyValueInCellOK)
                        Else
                            ThisGrid.SetUserData(MyRow, MyColumn, Nothing)
                        End If
                    Next

                    ' end za cell
                Next

                ' end za function
            Catch ex As Exception
                ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
            End Try
        End Sub

        ''' <summary>
        ''' Restores data columns, sum columns excluded, from the user data saved by
        ''' MeasuresInCOLSRedataTableX. Each non-empty cell takes its stored Double; empty cells are
        ''' set to Nothing again.
        ''' </summary>
        Private Sub MeasuresInCOLSRedataTable(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            ' deklaracija varijablu 
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Dim MyTotalAllRows As Integer = 0
            Dim MyValuePrev As Double = 0
            Dim MyValueCurr As Double = 0
            Dim MyValueNextCol As Double = 0
            'deklaracija za if
            Dim MyNumValid As Boolean
            Dim MyValueInCellOK As Double
            Dim nTotalSum As Double = 0

            Try
                For MyColumn = mvarFixedColumnCount To (ThisGrid.Cols.Count - mvarSumColumnCount) - 1
                    If Not IsNumeric(ThisGrid.Cols.Item(MyColumn).DataType) Then Continue For  ' <--  
                    MyValueInCellOK = 0
                    nTotalSum = 0
                    ThisGrid.Cols.Item(MyColumn).Format = "#,###.###################"
                    For MyRow = 1 To (ThisGrid.Rows.Count) - mvarSumRowCount - 1
                        Dim tpcell As Microsoft.AnalysisServices.AdomdClient.Cell = Nothing
                        Dim tmppm As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure = Nothing
                        MyNumValid = Not (ThisGrid.Item(MyRow, MyColumn) Is Nothing)  ' <-- da li je parsabilna, je li null, znamenka...

                        If MyNumValid Then
                            Try
                                ' A non-empty cell with no stored user data converts to 0 here and
                                ' is overwritten with 0.
                                MyValueInCellOK = CType(ThisGrid.GetUserData(MyRow, MyColumn), Double)
                            Catch ex As Exception
                                ' On a conversion failure the cell is written as 0 and the loop
                                ' goes on to the next row, unlike the early exit in
                                ' MeasuresInCOLSRedataTableX.
                                MyValueInCellOK = 0
                                Exit Try
                            End Try

                            ThisGrid.Item(MyRow, MyColumn) = MyValueInCellOK

                        Else
                            ThisGrid.Item(MyRow, MyColumn) = Nothing
                        End If
                    Next

                    ' end za cell
                Next

                ' end za function
            Catch ex As Exception
                ErrorMessage("MeasureInColumnsDataBottom", ex.Message, "Axis - 0")
            End Try
        End Sub

        ''' <summary>
        ''' Empties the summary row in every data column between the fixed and sum columns, whatever
        ''' its type, and reapplies the per-column style; it undoes what MeasuresInCOLSdataBottom
        ''' wrote.
        ''' </summary>
        Private Sub MeasuresInCOLSClearLastRow(ByRef ThisGrid As C1FlexGrid, ByVal MyStyle As CellStyle, ByVal StringFormat As String, Optional ByVal TipOperacije As String = "SUM")
            ' deklaracija varijablu 
            Dim MyRow As Integer = 0
            Dim MyColumn As Integer = 0
            Dim MyTotalAllRows As Integer = 0
            Dim MyValuePrev As Double = 0
            Dim MyValueCurr As Double = 0
            Dim MyValueNextCol As Double = 0
            'deklaracija za if
            Dim MyNumValid As Boolean
            Dim MyValueInCellOK As Double
            Dim nTotalSum As Double = 0

            Try
                For MyColumn = mvarFixedColumnCount To (ThisGrid.Cols.Count - mvarSumColumnCount) - 1
                    ThisGrid.Item((mvarRowCount - 1 + mvarFixedRowCount - 1), MyColumn) = Nothing
                    SetOnlyCellStyle(ThisGrid, Nothing, mvarRowCount - 1 + mvarFixedRowCount - 1, MyColumn, MyStyle, StringFormat)
                    ' end za cell
                Next

                ' end za function
            Catch ex As Exception
                ErrorMessage("MeasureInColumnsClearLastRow", ex.Message, "Axis - 0")
            End Try
        End Sub

        ''' <summary>
        ''' Gives a cell the style named prefix plus column index, such as My_Style_3 for column 3,
        ''' so all cells of one column share one style. The style is created from cStyle only on
        ''' first use; later calls reuse it and ignore cStyle. The summary routines pass their
        ''' StringFormat argument as the prefix.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles.Item(StyleStrig + Column.ToString) Is Nothing Then
                    cStyle = ThisGrid.Styles.Item(StyleStrig + Column.ToString)
                Else
                    ' Adding with a base style makes the new named style start from cStyle's font,
                    ' colors and alignment.
                    cStyle = ThisGrid.Styles.Add(StyleStrig + Column.ToString, cStyle)
                End If
                ' The numeric format is forced on every call, whatever format the base style
                ' carried.
                cStyle.Format = "#,###.##################"
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If cStyle.Font.Height + 2 > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + 2
                End If

            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try
        End Sub

#Region "simple select function bar"
        ''' <summary>
        ''' Lets the user pick or filter measures in a dialog, then re-runs the query. The first
        ''' measure hierarchy found across the cube's dimensions seeds the dialog, and Nothing is
        ''' passed if none exists. Cancel changes nothing; OK with an empty command removes the
        ''' RETURN clause and clears LastReturnStatement and MojiFilteri; OK with a command replaces
        ''' or appends the clause and records it in both.
        ''' </summary>
        Public Sub OnOrganizeMembers(ByVal sender As Object, ByVal e As System.EventArgs)
            Dim mymeasuresH As Heirarchy
            Dim bFound As Boolean = False

            ' Both loops stop at the first hierarchy marked as the measure hierarchy.
            For Each dim1 As Dimension In varAction.Cube.Dimensions
                For Each hierarchy1 As Heirarchy In dim1.Heirarchies
                    If hierarchy1.IsMeasureHierarchy Then
                        mymeasuresH = hierarchy1
                        bFound = True
                        Exit For
                    End If
                Next
                If bFound Then Exit For
            Next

            ' Without a result grid the handler does nothing.
            If GridQueryResults Is Nothing Then
            Else
                Dim QueryMeasures As QueryAdomdCellMembers = Nothing
                Dim QueryMeasures1 As QueryTableParserMembers = Nothing
                Dim mymeastest As String = ""
                Dim Matrica, Matrica1 As String
                Dim Axis1 As TableAxisIndexEnum
                Dim tmojib As String = ""
                Dim wasOrganized As Boolean = False
                Dim onbox As New DialogOrganizeSearchMembersDT(mymeasuresH, mvarQmeasures)
                onbox.ImageList16 = FormMain.MainForm.ImageList16
                onbox.ImageList16Olap = FormMain.MainForm.ImageList16Olap
                ' The dialog receives both the saved original filter and the filter currently
                ' applied.
                onbox.OriginalFilter = OriginalWherePart
                onbox.MojFilter = varAction.MojiFilteri
                onbox.SetButtonIcons()
                onbox.ShowDialog(Me)

                ' Results are read only after OK, and before the dialog is disposed below.
                If onbox.DialogOk Then
                    mymeastest = onbox.MdxCommand
                    wasOrganized = True
                    tmojib = onbox.WithMemberExpression
                End If

                onbox.Close()
                onbox.Dispose()
                onbox = Nothing
                Matrica = ""
                Matrica1 = ""

                ' Entered on Cancel, where nothing happens, or on OK with an empty command, where
                ' the clause is removed.
                If mymeastest = "" OrElse Not wasOrganized Then
                    If mymeastest = "" AndAlso wasOrganized Then
                        Dim StrMat As String = ""
                        StrMat = varAction.MDX
                        ' The first RETURN keyword in any case, outside bracketed names and
                        ' standing as a whole word, marks the clause. pos is its offset.
                        Dim pos As Integer = FindReturnClause(StrMat)
                        ' A clause at offset 0 and no clause at all (-1) both count as absent and
                        ' leave the MDX unchanged.
                        If pos > 0 Then
                            ' pos - 1 also drops the one character just before RETURN, which is
                            ' normally the separator. Everything from RETURN on is removed.
                            varAction.MDX = varAction.MDX.Substring(0, pos - 1)
                        End If
                        ' Both are cleared so they match a query that no longer carries a RETURN
                        ' clause.
                        LastReturnStatement = ""
                        varAction.MojiFilteri = ""
                        ExecuteQuery(varAction, MaxNUDnumber)
                    End If
                Else
                    Dim StrMat As String = ""
                    StrMat = varAction.MDX
                    Dim pos As Integer = FindReturnClause(StrMat)
                    If pos > 0 Then
                        ' Example: for SELECT ... FROM [Sales] RETURN a and command b, the old
                        ' clause and the space before it are dropped and the query ends with CRLF,
                        ' RETURN, CRLF, b.
                        varAction.MDX = varAction.MDX.Substring(0, pos - 1) & vbCrLf & "RETURN" & vbCrLf & mymeastest
                    Else
                        ' With no clause found the new one is appended to the end of the query.
                        varAction.MDX = varAction.MDX & vbCrLf & "RETURN" & vbCrLf & mymeastest
                    End If
                    ' The command text is stored both as the current filter and as
                    ' LastReturnStatement before the query is re-run.
                    varAction.MojiFilteri = mymeastest
                    LastReturnStatement = mymeastest
                    ExecuteQuery(varAction, MaxNUDnumber)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Writes are kept only while bXX is True; after one write further sets are ignored until
        ''' bXX is True again.
        ''' </summary>
        Public Property OriginalWherePart() As String
            Get
                Return mvarOriginalWherePart
            End Get
            Set(ByVal Value As String)
                If bXX Then
                    mvarOriginalWherePart = Value
                    bXX = False
                End If
            End Set
        End Property

        Public Property LastReturnStatement() As String
            Get
                Return mvarLastReturnStatement
            End Get
            Set(ByVal Value As String)
                mvarLastReturnStatement = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the offset of the first whole-word RETURN outside square-bracketed names,
        ''' matched case-insensitively, or -1 if there is none. Examples: X return Y gives 2;
        ''' [RETURN] and RETURNS are not matches.
        ''' </summary>
        Private Function FindReturnClause(ByVal Mdx As String) As Integer
            ' Upper-casing a copy makes the ordinal comparison below case-insensitive.
            Dim up As String = Mdx.ToUpper
            Dim inBracket As Boolean = False
            Dim i As Integer = 0
            ' Stops once fewer than six characters remain, since RETURN could no longer fit; text
            ' shorter than six characters returns -1.
            While i <= up.Length - 6
                Dim c As Char = up(i)
                If inBracket Then
                    If c = "]"c Then
                        ' Inside a bracketed name ]] is an escaped bracket, so both characters are
                        ' stepped over and the name continues, while a single ] ends it; [A]]B] is
                        ' one name.
                        If i + 1 < up.Length AndAlso up(i + 1) = "]"c Then
                            i += 1
                        Else
                            inBracket = False
                        End If
                    End If
                ElseIf c = "["c Then
                    inBracket = True
                ElseIf String.CompareOrdinal(up, i, "RETURN", 0, 6) = 0 _
                    AndAlso (i = 0 OrElse Not (Char.IsLetterOrDigit(up(i - 1)) OrElse up(i - 1) = "_"c)) _
                    AndAlso (i + 6 = up.Length OrElse Not (Char.IsLetterOrDigit(up(i + 6)) OrElse up(i + 6) = "_"c)) Then
                    ' Reached only when neither neighbour is a letter, digit or underscore, so
                    ' XRETURN and RETURN_X are passed over.
                    Return i
                End If
                i += 1
            End While
            Return -1
        End Function

        ''' <summary>
        ''' Picks the QueryMeasure for a grid column. With no QueryMeasures it returns Nothing; with
        ''' exactly one it returns that item for any column; otherwise it searches mvarQmeasures for
        ''' the measure whose caption equals the text in row 0 of the column, returning Nothing when
        ''' none matches. MyRow does not affect the result.
        ''' </summary>
        Private Function GetFastQueryMeasureQM(ByRef MyGridControl As C1FlexGrid, ByVal MyRow As Integer, ByVal MyColumn As Integer) As QueryMeasure
            Dim querymeasure As QueryMeasure = Nothing
            If QueryMeasures Is Nothing Then
                Return querymeasure
            ElseIf QueryMeasures.Count <= 0 Then
                Return querymeasure
            ElseIf QueryMeasures.Count = 1 Then
                Return QueryMeasures.Item(0)
            Else
                'get column
                For Each qm As QueryMeasure In mvarQmeasures
                    If qm.MeasureCaption = MyGridControl.Item(0, MyColumn).ToString Then
                        Return qm
                    End If
                Next
                Return querymeasure
            End If
        End Function

#End Region
    End Class
End Namespace
