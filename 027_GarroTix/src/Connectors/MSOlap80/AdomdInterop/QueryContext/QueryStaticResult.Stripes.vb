' Paints alternating colour bands onto the rows of a C1FlexGrid that shows a query result,
' recolouring the header cells and data cells of each chosen row. StripesPrepare reads a
' semicolon-separated spec into the shared fields StripesHierarchyStart, StripesRowStart and
' StripesStep. StripesHierarchyColumnIndex and StripesHierarchyRowIndex can turn a hierarchy name
' into a 1-based grid column or row position. StripesDoWork stripes every StripesStep-th row at a
' fixed rhythm, while StripesDoWorkH and StripesDoWorkH_Full start a new band each time the member
' in the chosen header column changes. The painting passes build or reuse named grid styles from
' each cell's current style, keyed by number format and an optional Type. Their main bodies run
' inside Try blocks that swallow exceptions, so a failure stops the work where it happened and
' leaves the grid partly striped.
#Region " Imports "

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Common.ErrorInfo
Imports GarroTix.Common.CommonDefinitions
Imports GarroTix.Common.ErrorUtils
Imports GarroTix.Utility.Utils
Imports GarroTix.Common.AdomdServer.Constants
Imports GarroTix.Handlers.QueryContext

#End Region

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext


    Partial Public Class QueryStaticResult
        Implements ITableResult



        ''' <summary>
        ''' Stripes rows at a fixed rhythm: the first striped row is StripesRowStart rows into the
        ''' data area, and every StripesStep-th row after it is also striped, up to the last of
        ''' Me.RowCount data rows. The three fields are read as StripesPrepare or earlier code left
        ''' them.
        ''' </summary>
        Private Sub StripesDoWork(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color)
            Dim NewStyle As C1.Win.C1FlexGrid.CellStyle
            Dim BackStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedRowStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedColStyle As C1.Win.C1FlexGrid.CellStyle

            ' Only FixedColStyle is used below, as the fallback for header cells that have no
            ' style of their own.
            FixedRowStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            FixedColStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            DataStyle = StyleData(MyGridControl, "DataStyle")

            Try
                Dim X As Integer
                Dim Y As Integer
                Dim Z As Integer
                Dim S As Integer

                Dim ua As System.Drawing.Color
                ' Example: with Rows.Fixed = 2, StripesRowStart = 2, StripesStep = 2 and RowCount
                ' = 5, S takes 3 and 5. The first data row (grid row 2) stays plain and every
                ' second row after it is coloured.
                For S = (MyGridControl.Rows.Fixed + (StripesRowStart - 1)) To MyGridControl.Rows.Fixed + Me.RowCount - 1 Step StripesStep
                    ' Header columns from the 1-based StripesHierarchyStart to the last fixed
                    ' column are coloured. If StripesHierarchyStart - 1 is past FixedColumnCount -
                    ' 1, this loop does nothing and DidWeHaveStripesRow is not set for the row.
                    For X = (StripesHierarchyStart - 1) To Me.FixedColumnCount - 1
                        Me.DidWeHaveStripesRow = True
                        BackStyle = MyGridControl.GetCellStyle(S, X)
                        If BackStyle Is Nothing Then BackStyle = FixedColStyle
                        If BackStyle Is Nothing = True Then
                            ' Nema nista bolje na raspolaganju
                        Else
                            ' Every striped header cell goes through one named style. When that
                            ' style exists, it is passed with the cell's current style to
                            ' CellStyleClone; otherwise Styles.Add creates it based on the cell's
                            ' style. The check relies on the name lookup yielding Nothing for an
                            ' unknown name.
                            If MyGridControl.Styles("NRMS_xdataH_R__C_") IsNot Nothing Then
                                NewStyle = MyGridControl.Styles("NRMS_xdataH_R__C_")
                                NewStyle = CellStyleClone(NewStyle, BackStyle)
                            Else
                                NewStyle = MyGridControl.Styles.Add("NRMS_xdataH_R__C_", BackStyle)
                            End If
                            NewStyle.BackColor = Bcolor
                            NewStyle.ForeColor = Fcolor
                            MyGridControl.SetCellStyle(S, X, NewStyle)
                        End If
                    Next
                    BackStyle = Nothing
                    ' Data columns follow the fixed columns. Cells with no style are skipped, so
                    ' NewStyle is assigned in both branches before it is recoloured below.
                    For Y = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                        BackStyle = MyGridControl.GetCellStyle(S, Y)

                        If BackStyle Is Nothing = True Then 'Siguro ne treba
                            Continue For
                            'Nema nista bolje na raspolaganju
                        Else
                            ' Format is part of the style name, so cells with different number
                            ' formats get separate striped styles. A Nothing Format is turned into
                            ' an empty string so the name can be built, and this also writes the
                            ' empty Format back onto the cell's style.
                            If BackStyle.Format Is Nothing = True Then BackStyle.Format = "" 'Zato sto ne smi null
                            If MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & "_C_") IsNot Nothing Then
                                NewStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & "_C_")
                                NewStyle = CellStyleClone(NewStyle, BackStyle)
                            Else
                                NewStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" & BackStyle.Format & "_C_", BackStyle)
                            End If
                        End If
                        NewStyle.BackColor = Bcolor
                        NewStyle.ForeColor = Fcolor
                        MyGridControl.SetCellStyle(S, Y, NewStyle)
                    Next
                Next
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Parses a stripe spec such as "h2;r3;s0". The spec is upper-cased and trimmed, then split
        ''' on ';', and each token is read by its first letter: H for StripesHierarchyStart, R for
        ''' StripesRowStart and S for StripesStep; other tokens are ignored. Traced, that example
        ''' gives StripesHierarchyStart = 2 when there are at least two row hierarchies,
        ''' StripesRowStart = 3, and StripesStep = 2 because 0 falls back to 2. A field whose letter
        ''' is absent keeps its earlier value.
        ''' </summary>
        Private Sub StripesPrepare(ByVal hs As String)
            Dim Data As String()
            Dim ValueS As String
            Dim Index As Integer


            Try
                ValueS = ""

                ' A Nothing spec throws here, and the outer Catch leaves all three fields
                ' unchanged. Only the whole string is trimmed, so a token like " R3" that follows
                ' a space does not start with R and is ignored.
                hs = hs.ToUpper.Trim
                If String.IsNullOrEmpty(hs) = False Then
                    Data = Split(hs, ";")
                    If Data.Length > 0 Then
                        For Index = 0 To Data.Length - 1
                            If Data(Index).StartsWith("H") = True Then
                                Try
                                    ' Replace removes every occurrence of the letter, and the
                                    ' assignment converts the rest to an Integer. Text that does
                                    ' not convert lands in the inner Catch and gets the default.
                                    ValueS = Replace(Data(Index), "H", "")
                                    StripesHierarchyStart = ValueS.Trim
                                    ' A hierarchy number above RowHeirarchies.Count, or one that
                                    ' is not positive, falls back to mvarFixedColumnCount + 1. Its
                                    ' 0-based index, mvarFixedColumnCount, lies just past the
                                    ' columns that StripesHierarchyColumnIndex scans.
                                    If StripesHierarchyStart > Me.RowHeirarchies.Count Then
                                        StripesHierarchyStart = Me.mvarFixedColumnCount + 1
                                    ElseIf StripesHierarchyStart <= 0 Then
                                        StripesHierarchyStart = Me.mvarFixedColumnCount + 1
                                    End If
                                Catch exInt As Exception
                                    StripesHierarchyStart = Me.mvarFixedColumnCount + 1
                                End Try
                            ElseIf Data(Index).StartsWith("R") = True Then
                                Try
                                    ValueS = Replace(Data(Index), "R", "")
                                    StripesRowStart = ValueS.Trim
                                    ' A row start of zero or less, or unreadable text, becomes 2,
                                    ' so striping begins on the second data row.
                                    If StripesRowStart <= 0 Then
                                        StripesRowStart = 2
                                    End If
                                Catch exInt As Exception
                                    StripesRowStart = 2
                                End Try
                            ElseIf Data(Index).StartsWith("S") = True Then
                                Try
                                    ValueS = Replace(Data(Index), "S", "")
                                    StripesStep = ValueS.Trim
                                    ' A step of zero or less, or unreadable text, becomes 2, which
                                    ' stripes every other row. This also means the step loop in
                                    ' StripesDoWork never gets a zero or negative step from this
                                    ' parser.
                                    If StripesStep <= 0 Then
                                        StripesStep = 2
                                    End If
                                Catch exInt As Exception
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
        ''' Outside Standard display mode, turns StripesHierarchyStart from a 1-based row-hierarchy
        ''' position into the 1-based grid column that shows that hierarchy. The name comes from
        ''' NekiH when it has more than three characters, otherwise from
        ''' RowHeirarchies(StripesHierarchyStart - 1); with neither, nothing changes. The fixed
        ''' columns of grid row mvarFixedRowCount are scanned right to left, and the rightmost
        ''' column whose QueryStaticReportMember has that HierarchyUniqueName wins. Example: if that
        ''' hierarchy is shown in grid column 2, StripesHierarchyStart becomes 3.
        ''' </summary>
        Private Sub StripesHierarchyColumnIndex(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal NekiH As String = "")
            Dim CurHeirarchy As AdomdInterop.Solutions.QueryStaticReportHierarchy

            Dim Xh As Integer
            Dim nodeName As String

            Try
                If DisplayMode = DisplayModeEnum.Standard Then Exit Sub
                CurHeirarchy = Nothing

                ' A StripesHierarchyStart of zero or less passes this test but makes the index -1.
                ' The resulting exception ends the method through the Catch with nothing changed.
                If Me.RowHeirarchies.Count >= StripesHierarchyStart Then
                    CurHeirarchy = Me.RowHeirarchies(StripesHierarchyStart - 1)
                End If
                ' Or evaluates both sides, which does no harm here because neither side
                ' dereferences CurHeirarchy.
                If CurHeirarchy IsNot Nothing Or ((String.IsNullOrEmpty(NekiH) = False) AndAlso NekiH.Length > 3) Then

                    If String.IsNullOrEmpty(NekiH) = False AndAlso NekiH.Length > 3 Then
                        nodeName = NekiH
                    Else
                        nodeName = CurHeirarchy.HierarchyUniqueName
                    End If

                    For Xh = Me.mvarFixedColumnCount - 1 To 0 Step -1
                        ' A cell whose user data is Nothing throws on GetType. That ends the scan
                        ' through the Catch and keeps the earlier StripesHierarchyStart.
                        If MyGridControl.GetUserData(mvarFixedRowCount, Xh).GetType Is GetType(QueryStaticReportMember) Then
                            If nodeName = (CType(MyGridControl.GetUserData(mvarFixedRowCount, Xh), QueryStaticReportMember)).HierarchyUniqueName Then
                                ' The value is stored 1-based, matching how the painting methods
                                ' read it as StripesHierarchyStart - 1.
                                StripesHierarchyStart = Xh + 1
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Column-axis counterpart of StripesHierarchyColumnIndex. It resolves
        ''' StripesHierarchyStart_Col from a ColumnHeirarchies position, or from NekiH, by scanning
        ''' the fixed rows in grid column mvarFixedColumnCount and storing the matching row index
        ''' plus one. The same rules apply to Standard mode, short names, an out-of-range position
        ''' and user data that is Nothing.
        ''' </summary>
        Private Sub StripesHierarchyRowIndex(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, Optional ByVal NekiH As String = "")
            Dim CurHeirarchy_col As AdomdInterop.Solutions.QueryStaticReportHierarchy

            Dim Xh As Integer
            Dim nodeName As String

            Try
                If DisplayMode = DisplayModeEnum.Standard Then Exit Sub
                CurHeirarchy_col = Nothing

                If Me.ColumnHeirarchies.Count >= StripesHierarchyStart_Col Then
                    CurHeirarchy_col = Me.ColumnHeirarchies(StripesHierarchyStart_Col - 1)
                End If
                If CurHeirarchy_col IsNot Nothing Or ((String.IsNullOrEmpty(NekiH) = False) AndAlso NekiH.Length > 3) Then

                    If String.IsNullOrEmpty(NekiH) = False AndAlso NekiH.Length > 3 Then
                        nodeName = NekiH
                    Else
                        nodeName = CurHeirarchy_col.HierarchyUniqueName
                    End If

                    ' The scan runs bottom-up, so the lowest matching header row wins.
                    For Xh = Me.mvarFixedRowCount - 1 To 0 Step -1
                        If MyGridControl.GetUserData(Xh, mvarFixedColumnCount).GetType Is GetType(QueryStaticReportMember) Then
                            If nodeName = (CType(MyGridControl.GetUserData(Xh, mvarFixedColumnCount), QueryStaticReportMember)).HierarchyUniqueName Then
                                StripesHierarchyStart_Col = Xh + 1
                                Exit For
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Stripes rows in bands by member rather than by a fixed step. For each data row it reads
        ''' column StripesHierarchyStart - 1, starts a new band whenever the member's
        ''' MemberUniqueName differs from the previous one, and alternates bands between plain and
        ''' coloured. Example: members A, A, B, B, C down the rows give plain, plain, coloured,
        ''' coloured, plain. Type is appended to style names so that separate calls can keep
        ''' separate styles.
        ''' </summary>
        Private Sub StripesDoWorkH(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")
            Dim NewStyle As C1.Win.C1FlexGrid.CellStyle
            Dim BackStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedRowStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedColStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DrawThisLine As Boolean
            Dim StripesOn As Boolean
            Dim ColumnFirst As Integer
            Dim CurrentS As String
            Dim LastS As String
            Dim ua As Microsoft.AnalysisServices.AdomdClient.Member
            Dim MemberC As QueryStaticReportMember

            ' In Standard mode the pass is done by StripesDoWorkH_Full, which reads
            ' QueryTableParserMember user data. The Type passed in is not forwarded; an empty Type
            ' is used instead.
            If DisplayMode = DisplayModeEnum.Standard Then

                StripesDoWorkH_Full(MyGridControl, Bcolor, Fcolor, "")
                Exit Sub
            End If
            FixedRowStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            FixedColStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            DataStyle = StyleData(MyGridControl, "DataStyle")


            DrawThisLine = False
            StripesOn = False
            ColumnFirst = StripesHierarchyStart - 1


            CurrentS = ""
            LastS = ""

            Try


                ' Seeding LastS from the first data row means that row never flips the band, so
                ' painting starts in a plain band. User data that is Nothing throws here and ends
                ' the pass before any row is painted.
                If CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), Object).GetType Is GetType(QueryStaticReportMember) Then
                    MemberC = CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), QueryStaticReportMember)
                    LastS = MemberC.MemberUniqueName
                End If

                Dim X As Integer
                Dim Y As Integer
                Dim Z As Integer
                Dim S As Integer

                Dim MemberT As QueryStaticReportMember
                Dim ub As System.Drawing.Color

                For S = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                    ' Rows whose user data is of another type keep the previous CurrentS, so they
                    ' stay in the current band. User data that is Nothing throws and ends the
                    ' pass.
                    If CType(MyGridControl.GetUserData(S, StripesHierarchyStart - 1), Object).GetType Is GetType(QueryStaticReportMember) Then
                        MemberT = CType(MyGridControl.GetUserData(S, StripesHierarchyStart - 1), QueryStaticReportMember)
                        CurrentS = MemberT.MemberUniqueName
                    End If
                    If CurrentS <> LastS Then
                        ' The second = is a comparison, so this assigns Not StripesOn and toggles
                        ' the band at each member change.
                        StripesOn = StripesOn = False
                        LastS = CurrentS
                    End If

                    If StripesOn = True Then

                        ' This loop runs exactly once, so the hierarchy column is the only header
                        ' column that gets coloured.
                        For X = (StripesHierarchyStart - 1) To (StripesHierarchyStart - 1)
                            Me.DidWeHaveStripesRow = True
                            BackStyle = MyGridControl.GetCellStyle(S, X)
                            If BackStyle Is Nothing Then BackStyle = FixedColStyle
                            If BackStyle Is Nothing Then
                                ' Nema nista bolje na raspolaganju
                            Else
                                If MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_") IsNot Nothing Then
                                    NewStyle = MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_")
                                    NewStyle = CellStyleClone(NewStyle, BackStyle)
                                Else
                                    NewStyle = MyGridControl.Styles.Add("NRMS_xdataH_R_" + Type + "_C_", BackStyle)
                                End If
                                NewStyle.BackColor = Bcolor
                                NewStyle.ForeColor = Fcolor
                                MyGridControl.SetCellStyle(S, X, NewStyle)
                            End If

                        Next
                        BackStyle = Nothing
                        ' Uses the same data-column styling as StripesDoWork, with Type added to
                        ' the style name after the format. A Nothing Format is again replaced by
                        ' an empty string before the name is built.
                        For Y = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                            BackStyle = MyGridControl.GetCellStyle(S, Y)
                            If BackStyle Is Nothing Then
                                Continue For
                                'Nema nista bolje na raspolaganju
                            Else
                                If BackStyle.Format Is Nothing = True Then BackStyle.Format = "" 'Zato sto ne smi null
                                If MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_") IsNot Nothing Then
                                    NewStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_")
                                    NewStyle = CellStyleClone(NewStyle, BackStyle)
                                Else
                                    NewStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_", BackStyle)
                                End If
                            End If
                            NewStyle.BackColor = Bcolor
                            NewStyle.ForeColor = Fcolor
                            MyGridControl.SetCellStyle(S, Y, NewStyle)
                        Next
                    End If


                Next

            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Uses the same banding as StripesDoWorkH and serves Standard display mode. Here the
        ''' hierarchy column's user data is read as QueryTableParserMember and compared by
        ''' UniqueName. Calls from StripesDoWorkH pass an empty Type.
        ''' </summary>
        Private Sub StripesDoWorkH_Full(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As System.Drawing.Color, ByVal Fcolor As System.Drawing.Color, Optional ByVal Type As String = "")
            'Tribao mi je da napravim 2 iste funkcije zbog stripesParse < da mi si ti mogao da objasnis sto si to stavio tako
            Dim NewStyle As C1.Win.C1FlexGrid.CellStyle
            Dim BackStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DataStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedRowStyle As C1.Win.C1FlexGrid.CellStyle
            Dim FixedColStyle As C1.Win.C1FlexGrid.CellStyle
            Dim DrawThisLine As Boolean
            Dim StripesOn As Boolean
            Dim ColumnFirst As Integer
            Dim CurrentS As String
            Dim LastS As String

            FixedRowStyle = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
            FixedColStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            DataStyle = StyleData(MyGridControl, "DataStyle")


            DrawThisLine = False
            StripesOn = False
            ColumnFirst = StripesHierarchyStart - 1


            CurrentS = ""
            LastS = ""
            Dim MemberT As QueryTableParserMember

            Try

                ' LastS is seeded from the first data row, where the loop below starts, so that
                ' row causes no flip, as in StripesDoWorkH.
                If CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), Object).GetType Is GetType(QueryTableParserMember) Then
                    MemberT = CType(MyGridControl.GetUserData(MyGridControl.Rows.Fixed, StripesHierarchyStart - 1), QueryTableParserMember)
                    LastS = MemberT.UniqueName
                End If

                Dim X As Integer
                Dim Y As Integer
                Dim Z As Integer
                Dim S As Integer
                Dim MemberC As QueryTableParserMember
                Dim ua As System.Drawing.Color
                For S = MyGridControl.Rows.Fixed To MyGridControl.Rows.Fixed + Me.RowCount - 1
                    ' As in StripesDoWorkH, rows without a QueryTableParserMember continue the
                    ' current band. A member change toggles StripesOn through the comparison
                    ' inside the assignment a few statements below.
                    If CType(MyGridControl.GetUserData(S, StripesHierarchyStart - 1), Object).GetType Is GetType(QueryTableParserMember) Then
                        MemberC = CType(MyGridControl.GetUserData(S, StripesHierarchyStart - 1), QueryTableParserMember)
                        CurrentS = MemberC.UniqueName
                    End If
                    If CurrentS <> LastS Then
                        StripesOn = StripesOn = False
                        LastS = CurrentS
                    End If

                    If StripesOn = True Then
                        ' This loop runs once, so the hierarchy column is the only header column
                        ' that gets coloured.
                        For X = (StripesHierarchyStart - 1) To (StripesHierarchyStart - 1)
                            Me.DidWeHaveStripesRow = True
                            BackStyle = MyGridControl.GetCellStyle(S, X)
                            If BackStyle Is Nothing Then BackStyle = FixedColStyle
                            If BackStyle Is Nothing Then
                                ' Nema nista bolje na raspolaganju
                            Else
                                If MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_") IsNot Nothing Then
                                    NewStyle = MyGridControl.Styles("NRMS_xdataH_R_" + Type + "_C_")
                                    NewStyle = CellStyleClone(NewStyle, BackStyle)
                                Else
                                    NewStyle = MyGridControl.Styles.Add("NRMS_xdataH_R_" + Type + "_C_", BackStyle)
                                End If
                                NewStyle.BackColor = Bcolor
                                NewStyle.ForeColor = Fcolor
                                MyGridControl.SetCellStyle(S, X, NewStyle)
                            End If
                        Next

                        BackStyle = Nothing
                        For Y = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount - 1
                            BackStyle = MyGridControl.GetCellStyle(S, Y)

                            If BackStyle Is Nothing Then
                                Continue For
                                'Nema nista bolje na raspolaganju
                            Else
                                If BackStyle.Format Is Nothing = True Then BackStyle.Format = "" 'Zato sto ne smi null
                                ' Style names combine format and Type, so each format and stripe
                                ' kind gets its own named style. The style is created from the
                                ' cell's style on first use and otherwise passed through
                                ' CellStyleClone.
                                If MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_") IsNot Nothing Then
                                    NewStyle = MyGridControl.Styles("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_")
                                    NewStyle = CellStyleClone(NewStyle, BackStyle)
                                Else
                                    NewStyle = MyGridControl.Styles.Add("NRMS_xdata_xdata_RD_" & BackStyle.Format & Type & "_C_", BackStyle)
                                End If
                            End If
                            NewStyle.BackColor = Bcolor
                            NewStyle.ForeColor = Fcolor
                            MyGridControl.SetCellStyle(S, Y, NewStyle)
                        Next
                    End If
                Next

            Catch ex As Exception
            End Try
        End Sub


    End Class

End Namespace
