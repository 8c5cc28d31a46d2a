' Reads a stripe setting string and paints alternating colour bands over column groups of a
' C1FlexGrid that shows an OLAP query result; it also builds short number formats for measures and
' clears generated grid styles. StripesPrepare fills StripesHierarchyStart, StripesRowStart and
' StripesStep from the setting. StripesHierarchyColumnIndex and StripesHierarchyRowIndex turn a
' hierarchy position or unique name into a grid index by scanning the user data in the header
' cells. StripesDoWorkH_Col reads StripesHierarchyStart_Col and changes colour each time the
' header member changes. The styles it creates have "_xdata" in their names, so
' ClearSpecificGridStyles removes them later.
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server.AdomdExtensions
Imports C1.Win.C1FlexGrid
Imports GarroTix.RS.CommonDefinitions
Imports GarroTix.Windows
Imports System.Drawing
Imports GarroTix.Connectors.MSOlap80.AdomdParser

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryTableResult
        Inherits GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryResult
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult
        ' pokriva rad i kolonu u full view-u koji zadovaljaju uslove STRIPES u querry-u

#Region " 'STRIPES' IN FULL VIEW "

#End Region
#Region "'S' THINGS"


#End Region

#Region " 'STRIPES' "
        ''' <summary>
        ''' Upper-cases and trims the setting, splits it on ";" and routes each token by its first
        ''' letter: H sets the hierarchy start, R the row start, S the step, and other tokens are
        ''' ignored. For example "h2;r3;s1" gives 2, 3 and 1, provided 2 is within
        ''' CPRowQueryHierarchies.Count. Fields not named in the string keep their earlier values. A
        ''' Nothing argument makes ToUpper throw, and the outer Catch then leaves every field
        ''' unchanged.
        ''' </summary>
        Private Sub StripesPrepare(ByVal hs As String)
            Try
                Dim A() As String
                Dim S As String = ""
                Dim i As Integer
                hs = hs.ToUpper.Trim
                If Not String.IsNullOrEmpty(hs) Then
                    A = Split(hs, ";")
                    If A.Length > 0 Then
                        For i = 0 To A.Length - 1
                            If A(i).StartsWith("H") Then
                                Try
                                    ' Replace removes every occurrence of the letter, so "H 2"
                                    ' still parses as 2.
                                    S = Replace(A(i), "H", "")
                                    ' CInt throws on non-numeric text, which lands in the Catch
                                    ' fallback. Fractional text is rounded, with halves going to
                                    ' even, so "2.5" becomes 2.
                                    StripesHierarchyStart = CInt((S.Trim))
                                    ' Values above the row hierarchy count, or zero and below,
                                    ' fall back to one past the fixed column count. With 3 fixed
                                    ' columns that is 4.
                                    If StripesHierarchyStart > CPRowQueryHierarchies.Count Then
                                        StripesHierarchyStart = mvarFixedColumnCount + 1
                                    ElseIf StripesHierarchyStart <= 0 Then
                                        StripesHierarchyStart = mvarFixedColumnCount + 1
                                    End If
                                Catch ex As Exception
                                    StripesHierarchyStart = mvarFixedColumnCount + 1
                                End Try
                            ElseIf A(i).StartsWith("R") Then
                                Try
                                    S = Replace(A(i), "R", "")
                                    StripesRowStart = CInt((S.Trim))
                                    ' Zero, negative or non-numeric values fall back to 2.
                                    If StripesRowStart <= 0 Then
                                        StripesRowStart = 2
                                    End If
                                Catch ex As Exception
                                    StripesRowStart = 2
                                End Try
                            ElseIf A(i).StartsWith("S") Then
                                Try
                                    S = Replace(A(i), "S", "")
                                    StripesStep = CInt((S.Trim))
                                    ' Unlike R, a step of zero is kept as it is. Only negative or
                                    ' non-numeric steps become 2.
                                    If StripesStep < 0 Then
                                        StripesStep = 2
                                    End If
                                Catch ex As Exception
                                    StripesStep = 2
                                End Try
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' In FULL_VIEW the work is passed to StripesDoWorkH_Full_Col. In other modes it walks the
        ''' data columns and reads the ADOMD Member stored in header row StripesHierarchyStart_Col -
        ''' 1. Isti flips each time that member's unique name differs from the previous column's, so
        ''' neighbouring columns of the same member share one band. In a banded column the header
        ''' cell and every styled data cell get Bcolor and Fcolor.
        ''' </summary>
        Private Sub StripesDoWorkH_Col(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As Color, ByVal Fcolor As Color, Optional ByVal Type As String = "")
            If DisplayMode = DisplayModeEnum.FULL_VIEW Then
                StripesDoWorkH_Full_Col(MyGridControl, Bcolor, Fcolor, Type)
            Else
                Dim cRowHeader, CcolHeader, CdataStyle, CnewStyle As CellStyle
                cRowHeader = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
                CcolHeader = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
                CdataStyle = StyleData(MyGridControl, "DataStyle")
                Dim Isti As Boolean = False
                Dim izmjena As Boolean = False
                ' RowIndex is only reused as the loop variable of the single-pass header loop
                ' below, so this start value is overwritten there.
                Dim RowIndex As Integer = StripesHierarchyStart_Col - 1
                Dim TrImaHiearchy As String = ""
                Dim TrImaUniqueName As String = ""
                Try
                    '>> strike loop do iscrtavanja strike-a redova
                    If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                        With CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member)
                            TrImaUniqueName = .UniqueName
                        End With
                    End If
                    For Col As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                        ' When a column's user data is not a Member, TrImaHiearchy keeps the
                        ' previous column's name, so that column joins the band before it.
                        If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, Col) Is Microsoft.AnalysisServices.AdomdClient.Member Then
                            With CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, Col), Microsoft.AnalysisServices.AdomdClient.Member)
                                TrImaHiearchy = .UniqueName
                            End With
                        End If
                        If TrImaHiearchy <> TrImaUniqueName Then
                            Isti = Not Isti
                            TrImaUniqueName = TrImaHiearchy
                        End If
                        If Isti Then
                            ' The range has one value, so this runs once, for the single header
                            ' row that holds the stripe hierarchy.
                            For RowIndex = StripesHierarchyStart_Col - 1 To StripesHierarchyStart_Col - 1
                                ' The flag is set as soon as any column is banded, before the
                                ' style is checked. A run with no change of member leaves it as it
                                ' was.
                                DidWeHaveStripesCol = True
                                cRowHeader = MyGridControl.GetCellStyle(RowIndex, Col)
                                ' A header cell without its own style falls back to the generic
                                ' column-header style from StyleFixedCol.
                                If cRowHeader Is Nothing Then
                                    cRowHeader = CcolHeader
                                End If
                                If cRowHeader Is Nothing Then
                                Else
                                    ' All banded header cells with the same Type share one named
                                    ' style. Copying the current cell's Format and TextAlign into
                                    ' it therefore changes those values for every cell already
                                    ' using that style.
                                    If Not MyGridControl.Styles("NRMS_xdataHC_R_" & Type & "_C_") Is Nothing Then
                                        CnewStyle = MyGridControl.Styles("NRMS_xdataHC_R_" & Type & "_C_")
                                        CnewStyle = CellStyleClone(CnewStyle, cRowHeader)
                                    Else
                                        CnewStyle = MyGridControl.Styles.Add("NRMS_xdataHC_R_" & Type & "_C_", cRowHeader)
                                    End If
                                    CnewStyle.BackColor = Bcolor
                                    CnewStyle.ForeColor = Fcolor
                                    MyGridControl.SetCellStyle(RowIndex, Col, CnewStyle)
                                End If
                            Next
                            cRowHeader = Nothing
                            ' Only data cells that already have their own style are recoloured;
                            ' cells without one keep the grid default. Because the style name
                            ' includes the cell's Format, cells with different number formats get
                            ' separate banded styles. Format "#,#0" with Type "A" gives the key
                            ' "NRMS_xdata_xdataC_RD_#,#0A_C_".
                            For Row As Integer = FixedRowCount To FixedRowCount + RowCount - 1
                                cRowHeader = MyGridControl.GetCellStyle(Row, Col)
                                If cRowHeader Is Nothing Then
                                Else
                                    ' A missing Format is set to "" so the name can be built, and
                                    ' the key then becomes just the prefix, Type and suffix.
                                    If cRowHeader.Format Is Nothing Then cRowHeader.Format = ""
                                    If Not MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & cRowHeader.Format & Type & "_C_") Is Nothing Then
                                        CnewStyle = MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & cRowHeader.Format & Type & "_C_")
                                        CnewStyle = CellStyleClone(CnewStyle, cRowHeader)
                                    Else
                                        CnewStyle = MyGridControl.Styles.Add("NRMS_xdata_xdataC_RD_" & cRowHeader.Format & Type & "_C_", cRowHeader)
                                    End If
                                    CnewStyle.BackColor = Bcolor
                                    CnewStyle.ForeColor = Fcolor
                                    MyGridControl.SetCellStyle(Row, Col, CnewStyle)
                                End If
                            Next
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' StripesHierarchyStart comes in as a 1-based position in the row hierarchy list and
        ''' leaves as the 1-based index of the fixed column showing that hierarchy. A NekiH longer
        ''' than 3 characters replaces the looked-up name. The fixed columns of the first data row
        ''' are scanned from right to left, so the rightmost match wins. If nothing matches,
        ''' StripesHierarchyStart is left unchanged.
        ''' </summary>
        Private Sub StripesHierarchyColumnIndex(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal NekiH As String = "")
            Try
                Dim SelectedHierarchy As QueryTableParserHeirarchy
                Dim SelectedServerHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim sHeirarchyUniqueName As String
                If DisplayMode = DisplayModeEnum.FULL_VIEW Then
                    If mvarTableRowParser.Hierarchies.Count >= StripesHierarchyStart Then
                        SelectedHierarchy = mvarTableRowParser.Hierarchies.Item(StripesHierarchyStart - 1)
                    End If
                    ' A NekiH of 3 characters or fewer is treated as absent, so the hierarchy
                    ' found by position is used.
                    If Not SelectedHierarchy Is Nothing Or (Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3) Then
                        If Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3 Then
                            sHeirarchyUniqueName = NekiH
                        Else
                            sHeirarchyUniqueName = SelectedHierarchy.HiearchyUniqueName
                        End If
                        Dim i As Integer
                        For i = mvarFixedColumnCount - 1 To 0 Step -1
                            ' If a cell has no user data, GetType throws. The outer Catch then
                            ' ends the scan and StripesHierarchyStart keeps its current value.
                            If MyGridControl.GetUserData(mvarFixedRowCount, i).GetType Is GetType(QueryTableParserMember) Then
                                If sHeirarchyUniqueName = CType(MyGridControl.GetUserData(mvarFixedRowCount, i), QueryTableParserMember).HierarchyUniqueName Then
                                    StripesHierarchyStart = i + 1
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Else
                    ' Outside full view the hierarchy comes from CPRowQueryHierarchies. A cell
                    ' matches when the cube level of its Member's LevelName belongs to a hierarchy
                    ' with that unique name.
                    If CPRowQueryHierarchies.Count >= StripesHierarchyStart Then
                        SelectedServerHierarchy = CPRowQueryHierarchies.Item(StripesHierarchyStart - 1)
                    End If
                    If Not SelectedServerHierarchy Is Nothing Or (Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3) Then
                        If Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3 Then
                            sHeirarchyUniqueName = NekiH
                        Else
                            sHeirarchyUniqueName = SelectedServerHierarchy.UniqueName
                        End If
                        Dim i As Integer
                        For i = mvarFixedColumnCount - 1 To 0 Step -1
                            If MyGridControl.GetUserData(mvarFixedRowCount, i).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                If sHeirarchyUniqueName = mvarSelectedCube.GetLevelFromString(CType(MyGridControl.GetUserData(mvarFixedRowCount, i), Microsoft.AnalysisServices.AdomdClient.Member).LevelName).Heirarchy.UniqueName Then
                                    StripesHierarchyStart = i + 1
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Does the same for the column axis. It scans the header rows from bottom to top in the
        ''' first data column and writes the 1-based row index into StripesHierarchyStart_Col, which
        ''' StripesDoWorkH_Col uses minus one as the header row.
        ''' </summary>
        Private Sub StripesHierarchyRowIndex(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal NekiH As String = "")
            Try
                Dim SelectedHierarchy As QueryTableParserHeirarchy
                Dim SelectedServerHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                Dim sHeirarchyUniqueName As String
                If DisplayMode = DisplayModeEnum.FULL_VIEW Then
                    If mvarTableColumnParser.Hierarchies.Count >= StripesHierarchyStart_Col Then
                        SelectedHierarchy = mvarTableColumnParser.Hierarchies.Item(StripesHierarchyStart_Col - 1)
                    End If
                    If Not SelectedHierarchy Is Nothing Or (Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3) Then
                        If Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3 Then
                            sHeirarchyUniqueName = NekiH
                        Else
                            sHeirarchyUniqueName = SelectedHierarchy.HiearchyUniqueName
                        End If
                        Dim i As Integer
                        For i = mvarFixedRowCount - 1 To 0 Step -1
                            If MyGridControl.GetUserData(i, mvarFixedColumnCount).GetType Is GetType(QueryTableParserMember) Then
                                If sHeirarchyUniqueName = CType(MyGridControl.GetUserData(i, mvarFixedColumnCount), QueryTableParserMember).HierarchyUniqueName Then
                                    StripesHierarchyStart_Col = i + 1
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                Else
                    If CPColumnQueryHierarchies.Count >= StripesHierarchyStart_Col Then
                        SelectedServerHierarchy = CPColumnQueryHierarchies.Item(StripesHierarchyStart_Col - 1)
                    End If
                    If Not SelectedServerHierarchy Is Nothing Or (Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3) Then
                        If Not String.IsNullOrEmpty(NekiH) AndAlso NekiH.Length > 3 Then
                            sHeirarchyUniqueName = NekiH
                        Else
                            sHeirarchyUniqueName = SelectedServerHierarchy.UniqueName
                        End If
                        Dim i As Integer
                        For i = mvarFixedRowCount - 1 To 0 Step -1
                            If MyGridControl.GetUserData(i, mvarFixedColumnCount).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member) Then
                                If sHeirarchyUniqueName = mvarSelectedCube.GetLevelFromString(CType(MyGridControl.GetUserData(i, mvarFixedColumnCount), Microsoft.AnalysisServices.AdomdClient.Member).LevelName).Heirarchy.UniqueName Then
                                    StripesHierarchyStart_Col = i + 1
                                    Exit For
                                End If
                            End If
                        Next
                    End If
                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Flag for row banding; the code here only reads it and writes it through this property.
        ''' </summary>
        Private Property DidWeHaveStripesRow() As Boolean
            Get
                Return bDidWeHaveStripesRow
            End Get
            Set(ByVal Value As Boolean)
                bDidWeHaveStripesRow = Value
            End Set
        End Property

        ''' <summary>
        ''' Set by StripesDoWorkH_Col once any column is banded.
        ''' </summary>
        Private Property DidWeHaveStripesCol() As Boolean
            Get
                Return bDidWeHaveStripesCol
            End Get
            Set(ByVal Value As Boolean)
                bDidWeHaveStripesCol = Value
            End Set
        End Property

        ''' <summary>
        ''' Scans the column's header rows from bottom to top. For each QueryTableParserMember whose
        ''' UniqueName starts with "[MEASURES]", it looks for a QueryMeasure with the same name,
        ''' ignoring case, and returns the first match. When a measure member has no matching entry,
        ''' the scan goes on to higher header rows. With no match at all, ret is never assigned and
        ''' Nothing is returned.
        ''' </summary>
        Private Function GetMeasureForColumnFullView(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal colNumber As Integer) As QueryMeasure
            Dim ret As QueryMeasure
            Dim Zavrsio As Boolean = False
            Dim cnt As Integer = 0
            Dim Member As QueryTableParserMember = Nothing
            For cnt = MyGridControl.Rows.Fixed - 1 To 0 Step -1
                If TypeOf MyGridControl.GetUserData(cnt, colNumber) Is QueryTableParserMember Then
                    Member = CType(MyGridControl.GetUserData(cnt, colNumber), QueryTableParserMember)
                    If Not Member Is Nothing AndAlso Member.UniqueName.ToUpper.StartsWith("[MEASURES]") Then
                        For Each QueryMeasureEntry As QueryMeasure In QueryMeasures
                            If Member.Member.UniqueName.ToUpper.Equals(QueryMeasureEntry.MeasureName.ToUpper) Then
                                Return QueryMeasureEntry
                            End If
                        Next
                    End If
                End If
            Next
            Return ret
        End Function

        ''' <summary>
        ''' Copies only Format and TextAlign into StyleToReturn and returns that same object.
        ''' Colours and fonts stay as they were, so callers set BackColor and ForeColor afterwards.
        ''' </summary>
        Private Function CellStyleClone(ByVal StyleToReturn As CellStyle, ByVal StyleToClone As CellStyle) As CellStyle
            StyleToReturn.Format = StyleToClone.Format
            StyleToReturn.TextAlign = StyleToClone.TextAlign
            Return StyleToReturn
        End Function

        ''' <summary>
        ''' Non-numeric measures keep their own format, and percent-like formats go through
        ''' ProvjeriFormat. Otherwise the scale is picked from the larger absolute value of max and
        ''' min. With max 250 and min -4,500,000 the magnitude is 4,500,000, so the "M" format is
        ''' chosen and the value shows as 4.50 M, since each comma just left of the decimal point
        ''' divides by 1000.
        ''' </summary>
        Private Function MeasureFormatStringShort(ByVal Qm As QueryMeasure) As String
            Dim Mxv As Double = CType(Qm.MeasureMaxValue, Double)
            Dim MNv As Double = CType(Qm.MeasureMinValue, Double)
            Dim str As String = Qm.FormatString
            If Not Qm.IsNumeric Then
                Return str
            Else
                ' A format counts as a percentage if it contains "%", is exactly lower-case "p",
                ' or equals "percent" in any case.
                If (Qm.FormatString.Contains("%")) Or (Qm.FormatString = "p") Or (Qm.FormatString.ToUpper = "percent".ToUpper) Then
                    str = mvarSelectedCube.ProvjeriFormat(Qm.FormatString)
                    Return str
                End If
            End If
            ' If both values are negative, the magnitude is -min. If the signs are mixed, it is
            ' whichever side is larger in absolute value.
            If Mxv < 0 AndAlso MNv < 0 Then
                Mxv = MNv * (-1)
            ElseIf Mxv > 0 AndAlso MNv < 0 AndAlso MNv * (-1) > Mxv Then
                Mxv = MNv * (-1)
            End If
            ' A magnitude of zero, for example max 0 with any min, matches no branch, so the
            ' measure's own FormatString is returned.
            If Mxv > 0 AndAlso Mxv < 1000 Then
                str = "#,#0.00"
            ElseIf Mxv >= 1000 AndAlso Mxv < 1000000 Then
                str = "#,#0,.00 " & Chr(34) & "K" & Chr(34)
            ElseIf Mxv >= 1000000 Then
                str = "#,#0,,.00 " & Chr(34) & "M" & Chr(34)
            End If
            Return str
        End Function

        ''' <summary>
        ''' Uses the same rules as MeasureFormatStringShort but without decimals. A magnitude of
        ''' 12,345 picks the "K" format, so 12,345 shows as 12 K.
        ''' </summary>
        Private Function MeasureFormatStringShortNonZeros(ByVal Qm As QueryMeasure) As String
            Dim Mxv As Double = CType(Qm.MeasureMaxValue, Double)
            Dim MNv As Double = CType(Qm.MeasureMinValue, Double)
            Dim str As String = Qm.FormatString
            If Not Qm.IsNumeric Then
                Return str
            Else
                If (Qm.FormatString.Contains("%")) Or (Qm.FormatString = "p") Or (Qm.FormatString.ToUpper = "percent".ToUpper) Then
                    str = mvarSelectedCube.ProvjeriFormat(Qm.FormatString)
                    Return str
                End If
            End If
            If Mxv < 0 AndAlso MNv < 0 Then
                Mxv = MNv * (-1)
            ElseIf Mxv > 0 AndAlso MNv < 0 AndAlso MNv * (-1) > Mxv Then
                Mxv = MNv * (-1)
            End If
            If Mxv > 0 AndAlso Mxv < 1000 Then
                str = "#,#0"
            ElseIf Mxv >= 1000 AndAlso Mxv < 1000000 Then
                str = "#,#0, " & Chr(34) & "K" & Chr(34)
            ElseIf Mxv >= 1000000 Then
                str = "#,#0,, " & Chr(34) & "M" & Chr(34)
            End If
            Return str
        End Function

        Private Sub AutoSizeColAndRedrawGrid(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal PreskociAutoSize As Boolean = False)
        End Sub

        ''' <summary>
        ''' First clears the Format of DataStyle. Then, walking backwards so that removals don't
        ''' shift indexes still to be visited, it removes styles whose names start with "This",
        ''' "NewStyle" or "First" or contain "_xdata" in any case. That includes the stripe styles
        ''' made above. Styles at positions below 21 are kept whatever their names.
        ''' </summary>
        Private Sub ClearSpecificGridStyles(ByRef myGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            Try
                If Not myGridControl.Styles Is Nothing AndAlso myGridControl.Styles.Count > 0 Then
                    Dim myst As C1.Win.C1FlexGrid.CellStyle
                    For Each myst In myGridControl.Styles
                        If myst.Name = "DataStyle" Then
                            myGridControl.Styles(myst.Name).Format = ""
                            Exit For
                        End If
                    Next
                    Try
                        For i As Integer = myGridControl.Styles.Count - 1 To 21 Step -1
                            If myGridControl.Styles(i).Name.StartsWith("This") Or myGridControl.Styles(i).Name.ToLower.Contains("_xdata") Or myGridControl.Styles(i).Name.StartsWith("NewStyle") Or myGridControl.Styles(i).Name.StartsWith("First") Then
                                myGridControl.Styles.Remove(myGridControl.Styles(i).Name)
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                End If
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Gives every fixed-column cell across all data rows the single style cs, which replaces
        ''' any band colour on the row headers.
        ''' </summary>
        Public Sub RepaintRowsAfterStripes_Fast(ByRef MyGridControl As C1FlexGrid, ByVal cs As CellStyle)
            For col As Integer = 0 To mvarFixedColumnCount - 1
                For Row As Integer = mvarFixedRowCount To mvarFixedRowCount + RowCount - 1
                    MyGridControl.SetCellStyle(Row, col, cs)
                Next
            Next
        End Sub

        ''' <summary>
        ''' Gives every header-row cell over the data columns the single style cs, which replaces
        ''' the band colours StripesDoWorkH_Col put on the column headers.
        ''' </summary>
        Private Sub RepaintColsAfterStripes_Fast(ByRef MyGridControl As C1FlexGrid, ByVal cs As CellStyle)
            For Row As Integer = 0 To mvarFixedRowCount - 1
                For col As Integer = mvarFixedColumnCount To mvarFixedColumnCount + ColumnCount - 1
                    MyGridControl.SetCellStyle(Row, col, cs)
                Next
            Next
        End Sub

#End Region

#Region "'S' THINGS"

        ''' <summary>
        ''' Exposes the cell-properties flag through ITableResult; the code here only stores and
        ''' returns it.
        ''' </summary>
        Public Property ImaLiCellProperties() As Boolean Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.ImaLiCellProperties
            Get
                Return bImaLiCellProperties
            End Get
            Set(ByVal Value As Boolean)
                bImaLiCellProperties = Value
            End Set
        End Property

#End Region


    End Class

End Namespace
