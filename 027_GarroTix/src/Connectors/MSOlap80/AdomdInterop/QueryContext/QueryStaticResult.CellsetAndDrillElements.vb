' Loads a static OLAP query result from a QueryStaticReportPanel and shows it in a C1FlexGrid.
' PrepareDataArray fetches the column, row and filter hierarchies and the data array, then records
' which axis carries the measures. DisplayCellset rebuilds that array after a sort, draws the grid
' by display mode and then, once, gathers per-measure statistics from the grid cells. The drill
' helpers collect the row and column members behind a grid cell and leave out measures-level
' members. The format helpers read FMO, FMSS and FMSNZ fields and an info block from delimited
' measure description strings. DisplayCellset's statistics pass and DisplayZerosInsteadNULLs both
' depend on the hierarchies, counts and data array being filled first.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult

#Region " CONSTANTS "
    ''' <summary>
    ''' Compared case-insensitively against each member's LevelUniqueName, so that members of the
    ''' measures level are never returned as drill elements.
    ''' </summary>
    Private Const TOKEN_MEASURES_LEVEL_UNIQUE_NAME As String = ("[Measures].[MeasuresLevel]")
#End Region

#Region " HIDE INHERITANCE "

#Region " MEMBERS IN Private Class MeasureDataFormat "


    ''' <summary>
    ''' True when a whole "||" field of the measure entry equals ImeMjere, alone or after "UNAME=",
    ''' ignoring case, so a short name does not match a longer measure listed earlier.
    ''' </summary>
    Private Shared Function MjeraImaIme(ByVal MjeraUnos As String, ByVal ImeMjere As String) As Boolean
        Return Array.Exists(Split(MjeraUnos, "||"), Function(s As String) s.ToUpper = ImeMjere.ToUpper OrElse s.ToUpper = "UNAME=" & ImeMjere.ToUpper)
    End Function

    ''' <summary>
    ''' Returns the FMO value of the first measure entry with a "||" field equal to ImeMjere or to
    ''' "UNAME=" and ImeMjere, ignoring case. Segment 0 before the first "||||" is never searched.
    ''' Example: "x||||UNAME=Sales||FMO=#,##0" with ImeMjere "sales" gives "#,##0". Returns "" when
    ''' nothing matches.
    ''' </summary>
    Private Function MjereZaStatickiFMO(ByVal MojeMjere As String, ByVal ImeMjere As String) As String

        Dim sMojeMjereLista(), sMojeMjereElementi, sMojeMjereElementiA() As String
        Dim sMojeMjereFMO As String
        Dim sTempIme, sTempLevelUniqueName As String

        'inicijalizacija varijabli
        sMojeMjereElementi = ""
        sTempIme = ""
        sMojeMjereFMO = ""
        Try

            sMojeMjereLista = Split(MojeMjere, "||||")
            If sMojeMjereLista.Length > 1 Then
                ' An empty first entry stops the whole search, even when later entries would
                ' match; in that case the result is "".
                If sMojeMjereLista(1).Length > 0 Then

                    For i = 1 To sMojeMjereLista.Length - 1

                        sTempIme = sMojeMjereLista(i)
                        If MjeraImaIme(sMojeMjereLista(i), ImeMjere) Then
                            sMojeMjereElementiA = Split(sMojeMjereLista(i), "||")

                            If sMojeMjereElementiA.Length > 0 Then
                                For j = 0 To sMojeMjereElementiA.Length - 1
                                    ' The test is case-sensitive and the first field starting with
                                    ' "FMO" wins; Replace then strips the "FMO=" text, so
                                    ' "FMO=0.00" yields "0.00".
                                    If sMojeMjereElementiA(j).StartsWith("FMO") Then
                                        sMojeMjereFMO = Replace(sMojeMjereElementiA(j), "FMO=", "")
                                        Return sMojeMjereFMO
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If
            End If

        Catch ex As Exception
            ' sMojeMjereFMO is only set just before returning, so a failure here always returns
            ' "".
            Return sMojeMjereFMO
        End Try

        Return sMojeMjereFMO
    End Function


    ''' <summary>
    ''' Works like MjereZaStatickiFMO but returns the FMSS field: entries are split on "||||", entry
    ''' 0 is skipped, the first entry matched by MjeraImaIme is split on "||", and its first field
    ''' starting with "FMSS" is returned without "FMSS=". Example: "x||||UNAME=Sales||FMSS=0" with
    ''' "Sales" gives "0". It returns "" when nothing matches or an error occurs.
    ''' </summary>
    Private Function MjereZaStatickiFMSS(ByVal MojeMjere As String, ByVal ImeMjere As String) As String

        Dim sMojeMjereLista(), sMojeMjereElementi, sMojeMjereElementiA() As String
        Dim sMojeMjereFMSS As String
        Dim sTempIme, sTempLevelUniqueName As String

        'inicijalizacija varijabli
        sMojeMjereElementi = ""
        sTempIme = ""
        sMojeMjereFMSS = ""

        Try

            sMojeMjereLista = Split(MojeMjere, "||||")
            If sMojeMjereLista.Length > 1 Then
                If sMojeMjereLista(1).Length > 0 Then

                    For i = 1 To sMojeMjereLista.Length - 1

                        sTempIme = sMojeMjereLista(i)
                        If MjeraImaIme(sMojeMjereLista(i), ImeMjere) Then
                            sMojeMjereElementiA = Split(sMojeMjereLista(i), "||")

                            If sMojeMjereElementiA.Length > 0 Then
                                For j = 0 To sMojeMjereElementiA.Length - 1
                                    ' A field such as "FMSNZ=..." does not start with "FMSS", so
                                    ' the two keys cannot be confused.
                                    If sMojeMjereElementiA(j).StartsWith("FMSS") Then
                                        sMojeMjereFMSS = Replace(sMojeMjereElementiA(j), "FMSS=", "")
                                        Return sMojeMjereFMSS
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If
            End If

        Catch ex As Exception
            Return sMojeMjereFMSS
        End Try

        Return sMojeMjereFMSS
    End Function

    ''' <summary>
    ''' Same search as MjereZaStatickiFMO and MjereZaStatickiFMSS, keyed on the "FMSNZ" field. It
    ''' returns "" when the first entry is empty, when no entry names the measure, or when the
    ''' matching entry has no FMSNZ field.
    ''' </summary>
    Private Function MjereZaStatickiFMSNZ(ByVal MojeMjere As String, ByVal ImeMjere As String) As String

        Dim sMojeMjereLista(), sMojeMjereElementi, sMojeMjereElementiA() As String
        Dim sMojeMjereFMSNZ As String
        Dim sTempIme, sTempLevelUniqueName As String

        'inicijalizacija varijabli
        sMojeMjereElementi = ""
        sTempIme = ""
        sMojeMjereFMSNZ = ""

        Try

            sMojeMjereLista = Split(MojeMjere, "||||")
            If sMojeMjereLista.Length > 1 Then
                If sMojeMjereLista(1).Length > 0 Then
                    For i = 1 To sMojeMjereLista.Length - 1

                        sTempIme = sMojeMjereLista(i)
                        If MjeraImaIme(sMojeMjereLista(i), ImeMjere) Then
                            sMojeMjereElementiA = Split(sMojeMjereLista(i), "||")
                            If sMojeMjereElementiA.Length > 0 Then
                                For j = 0 To sMojeMjereElementiA.Length - 1
                                    ' Only the first FMSNZ field of the first matching entry is
                                    ' used; later entries naming the same measure are never
                                    ' reached.
                                    If sMojeMjereElementiA(j).StartsWith("FMSNZ") Then
                                        sMojeMjereFMSNZ = Replace(sMojeMjereElementiA(j), "FMSNZ=", "")
                                        Return sMojeMjereFMSNZ
                                    End If
                                Next
                            End If
                        End If

                    Next

                End If
            End If

        Catch ex As Exception
            Return sMojeMjereFMSNZ
        End Try

        Return sMojeMjereFMSNZ
    End Function

    ''' <summary>
    ''' Returns the text between the first and second five-bar separators. Example:
    ''' "a|||||info|||||b" gives "info". It returns "" when there is no separator, when that segment
    ''' is empty, or when an error occurs.
    ''' </summary>
    Private Function MjereZaStatickiInfo(ByVal MojeMjere As String) As String

        Dim sMojeMjereLista(), sMojeMjereElementi() As String
        Dim sMojeMjereInfo, sMojeMjere, sMojeMjerePostProcess As String
        Dim sTempIme, sTempLevelUniqueName As String

        'inicijalizacija varijabli
        sMojeMjere = ""
        sTempIme = ""
        sMojeMjereInfo = ""

        Try

            sMojeMjereLista = Split(MojeMjere, "|||||")    'radi se o sve zajedno odvojeno sa '|||||'
            If sMojeMjereLista.Length > 1 Then
                If sMojeMjereLista(1).Length > 0 Then
                    ' Assigning to the function name and then exiting makes this segment the
                    ' return value.
                    MjereZaStatickiInfo = sMojeMjereLista(1)
                    Exit Function
                End If
            End If
        Catch ex As Exception
            MjereZaStatickiInfo = ""
            Exit Function
        End Try
        MjereZaStatickiInfo = ""

    End Function

#End Region

    ''' <summary>
    ''' Fills the shared hierarchies and data array from the panel and keeps the panel's measure
    ''' flags in step. Everything after the column check is skipped when there are no column
    ''' hierarchies.
    ''' </summary>
    Public Overridable Sub PrepareDataArray(ByRef MyQueryStaticReportPanel As QueryStaticReportPanel)

        '2.1. Dohvacanje heirarhije za kolone
        mvarColumnHeirarchies = MyQueryStaticReportPanel.GetColumnHeirarchies(mvarMeasureSpecified)
        ' If mvarMeasureSpecified is True after the column call, the measures sit on axis 0; only
        ' the False branch can move them to axis 1.
        If mvarMeasureSpecified = True Then mvarMeasureAxisPosition = 0

        If mvarMeasureSpecified = False Then
            mvarRowHeirarchies = MyQueryStaticReportPanel.GetRowHeirarchies(mvarMeasureSpecified)
            If mvarMeasureSpecified = True Then mvarMeasureAxisPosition = 1
        Else
            ' When measures are already placed on the columns, rows are fetched with True, and
            ' mvarMeasureAxisPosition stays 0.
            mvarRowHeirarchies = MyQueryStaticReportPanel.GetRowHeirarchies(True)
        End If

        '2.2. Ukoliko za kolone nema heirarhija prekida se dalje punjenje dataarray-a
        If mvarColumnHeirarchies Is Nothing Then
            Exit Sub
        Else
            If mvarColumnHeirarchies.Count <= 0 Then
                Exit Sub
            End If
        End If


        ' A failure fetching filters is ignored, so mvarFilterHeirarchies keeps any earlier value
        ' and the load continues.
        Try

            '2.3. Dohvacanje heirarhija za filter
            mvarFilterHeirarchies = MyQueryStaticReportPanel.GetFilterHeirarchies(True)
        Catch ex As Exception

        End Try


        'izdvaja samo nazive mjera iz Mojih Mjera
        FindMeasureNames()
        '2.4. Dohvacanje data arraya
        mvarDataArray = MyQueryStaticReportPanel.GetDataArray

        ' 2.6. 
        If MyQueryStaticReportPanel.MeasureAxisPosition <> mvarMeasureAxisPosition Then
            MyQueryStaticReportPanel.MeasureAxisPosition = mvarMeasureAxisPosition
        End If
        ' MeasureNotSpecified is kept as the inverse of mvarMeasureSpecified, so values that are
        ' equal mean the panel is out of step.
        If MyQueryStaticReportPanel.MeasureNotSpecified = mvarMeasureSpecified Then
            MyQueryStaticReportPanel.MeasureNotSpecified = Not mvarMeasureSpecified
        End If

        ' Runs last, so it works on the array just fetched and on the measure names found above.
        AddMembersToDataArray()

    End Sub

    Public Overridable Sub DisplayCellset(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByRef MyImageList16Olap As ImageList = Nothing) Implements ITableResult.DisplayCellset
        Dim sCalculateMeasures As Boolean = False
        ' The array is rebuilt only when a column has been sorted (mvarLastSortedCol is not -1)
        ' and a panel is held to fetch from.
        If mvarLastSortedCol = -1 OrElse mvarQueryStaticReportPanel Is Nothing Then
            sCalculateMeasures = False
        Else
            sCalculateMeasures = True
        End If
        ''izracun je potreban samo kod sortiranja, tj. reforme niza
        If sCalculateMeasures = True Then

            Dim sLastSortedCol As Integer = mvarLastSortedCol
            Try
                'napravi reset Lasta sksortirane kolonu jer se vjv dogadja sort kad se mice
                mvarLastSortedCol = -1
                'napuni array i to bez svega jer se ovo sve sortira upravo zbog toga sto posokom klika na svako U se to mora sve dodati
                If Not (mvarDataArray Is Nothing) Then
                    mvarDataArray = Nothing
                End If
                mvarDataArray = mvarQueryStaticReportPanel.GetDataArray
                AddMembersToDataArray()
            Catch ex As Exception
                mvarLastSortedCol = sLastSortedCol

            End Try


        End If

        'RESETIRANJE NAPREDNIH FUNKCIONALNOSTI
        With MyGridControl
            ' These grid options are set again on every display, before the mode-specific drawing
            ' runs.
            .AllowDragging = C1.Win.C1FlexGrid.AllowDraggingEnum.Both
            .AllowResizing = C1.Win.C1FlexGrid.AllowResizingEnum.Both
            .AutoClipboard = True
            .ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None
        End With

        ' An unknown display mode draws nothing and also skips the measure statistics below.
        Select Case mvarDisplayMode
            Case DisplayModeEnum.SimpleDisplay
                DisplaySimpleCellset(MyGridControl, MyImageList16Olap)
            Case DisplayModeEnum.PartialDisplay
                DisplayPartialCellset(MyGridControl, MyImageList16Olap)
            Case DisplayModeEnum.FullDisplay
                DisplayFullCellset(MyGridControl, MyImageList16Olap)
            Case Else
                Exit Sub
        End Select

        ' 4. Pronalazak i prikaz mjera za sve elemente iz data array-a
        'Moguce je da vec ima mjera
        If mvarIsMeasureChecked = True Then
            Exit Sub
        End If

        'Nema mjera
        If mvarQueryMeasures.Count = 0 Then
            Exit Sub
        End If

        '4.2
        'nema podataka
        If mvarDataArray Is Nothing Then Exit Sub
        If mvarDataArray.Length <= 0 Then Exit Sub

        ' The axis is copied before the walk so that later measure work uses the position chosen
        ' in PrepareDataArray.
        MeasureAxis = MeasureAxisPosition
        '4.3.
        If Not (mvarDataArray Is Nothing) Then

            Dim sRow, sColumn As Integer
            Dim sReportCell As QueryStaticReportCell
            Dim sMeasure As QueryMeasure

            Try
                'this.QueryMeasures jer u foreachpetlji ina foreach(ovo) u samoj petlji zeza se with
                For i As Integer = 0 To Me.QueryMeasures.Count - 1
                    ' For each measure the whole data area is scanned, starting at the fixed row
                    ' and column counts. Example: 2 measures over 3 rows and 4 columns means 24
                    ' cell checks.
                    sRow = FixedRowCount
                    For j As Integer = 0 To mvarRowCount - 1
                        sColumn = FixedColumnCount
                        For k As Integer = 0 To mvarColumnCount - 1
                            ' Data cells without a QueryStaticReportCell as user data are
                            ' skipped.
                            sReportCell = TryCast(MyGridControl.GetUserData(sRow, sColumn), QueryStaticReportCell)
                            If sReportCell IsNot Nothing AndAlso sReportCell.CellMeasure.Equals(Me.QueryMeasures(i).MeasureName) Then
                                'vrati vrijednost iz sreportcell
                                If sReportCell.CellIsNull = False AndAlso IsNumeric(sReportCell.CellValue) Then
                                    Me.QueryMeasures(i).IncreaseCellCount(sReportCell.CellValue)
                                    Me.QueryMeasures(i).IncreaseTrueCellCount(sReportCell.CellValue)
                                    Me.QueryMeasures(i).MeasureDataType = DbType.Double
                                ElseIf sReportCell.CellIsNull = True AndAlso IsNumeric(sReportCell.CellValue) Then
                                    Me.QueryMeasures(i).IncreaseTrueCellCount(sReportCell.CellValue)
                                End If
                            End If
                            sColumn = sColumn + 1
                        Next
                        sRow = sRow + 1
                    Next
                Next
                mvarIsMeasureChecked = True
            Catch ex As Exception

            End Try

            ' Runs even when the scan above failed partway, and averages only the measures whose
            ' IsNumeric is True.
            For Each sMeasure In Me.QueryMeasures
                If sMeasure.IsNumeric Then
                    sMeasure.MeasureAverageValueCalculate(0)
                End If
            Next
        End If

    End Sub

    Private Function GetDrillElementsForDisplay(ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer, ByRef MyMeasureElements As QueryStaticReportMembers) As QueryStaticReportMembers
        Return Nothing
    End Function

    ''' <summary>
    ''' Builds drill members from the hierarchies, using the grid row and column directly as member
    ''' indexes. All row members are added before the column members, and measures-level members are
    ''' skipped. With no hierarchies the result is an empty collection, never Nothing.
    ''' </summary>
    Private Function GetDrillElementsForDisplay(ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer) As QueryStaticReportMembers
        'Moraju se anatomizirati elementi koji su RowHeirarchy ili ColumnHeirarchy
        'Svi ostali elementi ukljucuju se u SelectClause

        Dim mvarDrilledDownElements As New QueryStaticReportMembers
        Dim sReturn As Integer
        Dim sQueryStaticReportHierarchy As QueryStaticReportHierarchy
        Dim sQueryStaticReportMember As QueryStaticReportMember

        If Not mvarRowHeirarchies Is Nothing Then
            If mvarRowHeirarchies.Count > 0 Then

                For Each sQueryStaticReportHierarchy In mvarRowHeirarchies
                    ' Each row hierarchy holds one member per grid row, so the row index picks the
                    ' member for this cell; a missing member is skipped.
                    sQueryStaticReportMember = sQueryStaticReportHierarchy.QueryStaticReportMembers(MyGridRow)
                    If Not (sQueryStaticReportMember Is Nothing) Then
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            ' The value returned by Add is stored but never read; passing False is
                            ' the same for every Add call in this file.
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If
        If Not mvarColumnHeirarchies Is Nothing Then
            If mvarColumnHeirarchies.Count > 0 Then
                For Each sQueryStaticReportHierarchy In mvarColumnHeirarchies
                    sQueryStaticReportMember = sQueryStaticReportHierarchy.QueryStaticReportMembers(MyGridColumn)
                    If Not (sQueryStaticReportMember Is Nothing) Then
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If

        Return mvarDrilledDownElements
    End Function

    ''' <summary>
    ''' Reads drill members from header user data in the grid rather than from the hierarchy
    ''' collections. The fixed rows of the clicked column are read first, then the fixed columns of
    ''' the clicked row. Each block runs only when the hierarchy collection it checks is non-empty.
    ''' </summary>
    Public Function GetDrillElementsForDisplay_ADOMD(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer) As QueryStaticReportMembers
        'Moraju se anatomizirati elementi koji su RowHeirarchy ili ColumnHeirarchy
        'Svi ostali elementi ukljucuju se u SelectClause

        Dim mvarDrilledDownElements As New QueryStaticReportMembers
        Dim sReturn As Integer

        Dim sI As Integer
        Dim sQueryStaticReportHierarchy As QueryStaticReportHierarchy
        Dim sQueryStaticReportMember As QueryStaticReportMember

        If Not mvarRowHeirarchies Is Nothing Then
            If mvarRowHeirarchies.Count > 0 Then
                'ne moze vuci mamber ako nema headera
                For sI = 0 To MyGridControl.Rows.Fixed - 1
                    ' The exact type test ignores header cells that hold other user data, such as
                    ' captions, and would also ignore subclasses of QueryStaticReportMember.
                    If Not MyGridControl.GetUserData(sI, MyGridColumn) Is Nothing AndAlso MyGridControl.GetUserData(sI, MyGridColumn).GetType() Is GetType(QueryStaticReportMember) Then
                        sQueryStaticReportMember = CType(MyGridControl.GetUserData(sI, MyGridColumn), QueryStaticReportMember)
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If
        If Not mvarColumnHeirarchies Is Nothing Then
            If mvarColumnHeirarchies.Count > 0 Then
                ' Fixed columns are counted with mvarFixedColumnCount, while fixed rows above use
                ' the grid's own Rows.Fixed.
                For sI = 0 To mvarFixedColumnCount - 1
                    If Not MyGridControl.GetUserData(MyGridRow, sI) Is Nothing AndAlso MyGridControl.GetUserData(MyGridRow, sI).GetType() Is GetType(QueryStaticReportMember) Then
                        sQueryStaticReportMember = CType(MyGridControl.GetUserData(MyGridRow, sI), QueryStaticReportMember)
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If

        Return mvarDrilledDownElements

    End Function

    ''' <summary>
    ''' Returns only the header members above the clicked column, taken from the fixed rows.
    ''' MyGridRow is not used. The result is empty when no row hierarchies exist.
    ''' </summary>
    Public Function GetDrillElementsCols_ADOMD(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer) As QueryStaticReportMembers
        'Moraju se anatomizirati elementi koji su RowHeirarchy ili ColumnHeirarchy
        'Svi ostali elementi ukljucuju se u SelectClause

        Dim mvarDrilledDownElements As New QueryStaticReportMembers
        Dim sReturn As Integer
        Dim sI As Integer

        Dim sQueryStaticReportHierarchy As QueryStaticReportHierarchy
        Dim sQueryStaticReportMember As QueryStaticReportMember

        If Not mvarRowHeirarchies Is Nothing Then
            If mvarRowHeirarchies.Count > 0 Then
                'ne moze vuci mamber ako nema headera
                For sI = 0 To MyGridControl.Rows.Fixed - 1
                    If Not MyGridControl.GetUserData(sI, MyGridColumn) Is Nothing AndAlso MyGridControl.GetUserData(sI, MyGridColumn).GetType() Is GetType(QueryStaticReportMember) Then
                        sQueryStaticReportMember = CType(MyGridControl.GetUserData(sI, MyGridColumn), QueryStaticReportMember)
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If
        Return mvarDrilledDownElements

    End Function

    ''' <summary>
    ''' Walks the data area in grid coordinates, so the data array must be indexed the same way as
    ''' the grid, offset by the fixed counts. Only null cells are rewritten, to 0 or to Nothing
    ''' depending on IsItReplaceNULLwithZeros. Non-null cells and empty array slots are left
    ''' untouched.
    ''' </summary>
    Public Sub DisplayZerosInsteadNULLs(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal MyIncludeData As Boolean = False) Implements ITableResult.DisplayZerosInsteadNULLs

        With MyGridControl
            .Redraw = False

            Dim sCaptionStyle As C1.Win.C1FlexGrid.CellStyle
            Dim sFixedRowCount, sFixedColumnCount As Integer
            Dim sRow, sColumn As Integer
            Dim sReportCell As QueryStaticReportCell

            Dim sCellStyleHyperlink, sCellStyleMeasure, sCellStyleTotal As C1.Win.C1FlexGrid.CellStyle

            sFixedRowCount = mvarFixedRowCount
            For sRow = 0 To mvarRowCount - 1
                sFixedColumnCount = mvarFixedColumnCount
                For sColumn = 0 To mvarColumnCount - 1
                    ' The data array and grid share indexes: sFixedRowCount and sFixedColumnCount
                    ' start at the fixed counts and move together with the data loop.
                    sReportCell = CType(mvarDataArray.GetValue(sFixedRowCount, sFixedColumnCount), QueryStaticReportCell)
                    If Not sReportCell Is Nothing Then
                        If sReportCell.CellIsNull Then
                            If IsItReplaceNULLwithZeros Then
                                .Item(sFixedRowCount, sFixedColumnCount) = 0
                            Else
                                .Item(sFixedRowCount, sFixedColumnCount) = Nothing
                            End If
                        End If
                    End If
                    sFixedColumnCount = sFixedColumnCount + 1
                Next
                sFixedRowCount = sFixedRowCount + 1
            Next

        End With
    End Sub

    ''' <summary>
    ''' Returns only the row-header members to the left of the clicked row, taken from the fixed
    ''' columns. MyGridColumn is not used. The result is empty when no column hierarchies exist.
    ''' </summary>
    Public Function GetDrillElementsRows_ADOMD(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyGridRow As Integer, ByVal MyGridColumn As Integer) As QueryStaticReportMembers
        'Moraju se anatomizirati elementi koji su RowHeirarchy ili ColumnHeirarchy
        'Svi ostali elementi ukljucuju se u SelectClause

        Dim mvarDrilledDownElements As New QueryStaticReportMembers
        Dim sReturn As Integer
        Dim sI As Integer

        Dim sQueryStaticReportHierarchy As QueryStaticReportHierarchy
        Dim sQueryStaticReportMember As QueryStaticReportMember

        If Not mvarColumnHeirarchies Is Nothing Then
            If mvarColumnHeirarchies.Count > 0 Then
                For sI = 0 To mvarFixedColumnCount - 1
                    If Not MyGridControl.GetUserData(MyGridRow, sI) Is Nothing AndAlso MyGridControl.GetUserData(MyGridRow, sI).GetType() Is GetType(QueryStaticReportMember) Then
                        sQueryStaticReportMember = CType(MyGridControl.GetUserData(MyGridRow, sI), QueryStaticReportMember)
                        If sQueryStaticReportMember.LevelUniqueName.ToUpper <> TOKEN_MEASURES_LEVEL_UNIQUE_NAME.ToUpper Then
                            sReturn = mvarDrilledDownElements.Add(sQueryStaticReportMember, False)
                        End If
                    End If
                Next
            End If
        End If
        Return mvarDrilledDownElements

    End Function

    ''' <summary>
    ''' Matches the text case-sensitively against the enum member names. Any other text leaves
    ''' mvarResultsMode unchanged.
    ''' </summary>
    Public Sub SetTableViewQTR(ByVal TableView As String)
        Dim TempRowDisplayMode As String = ""
        If TableView = GridResultsModeEnum.SimpleperformanceOLAP.ToString() Then
            mvarResultsMode = GridResultsModeEnum.SimpleperformanceOLAP
        ElseIf TableView = GridResultsModeEnum.OLAP.ToString Then
            mvarResultsMode = GridResultsModeEnum.OLAP
        End If
    End Sub

#End Region

#Region " MEMBERS IN Private Class QueryStaticResult "

#End Region

End Class
End Namespace
