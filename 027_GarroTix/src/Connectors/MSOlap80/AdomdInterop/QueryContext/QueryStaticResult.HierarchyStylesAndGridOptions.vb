' Applies per-hierarchy formatting and layout settings from this query result onto a C1FlexGrid.
' SetHierarchyStyles walks the row and column hierarchies and looks up a semicolon-separated
' format string for each one in HierarchyStyleCollection. It hands that string to
' DisplayTextAngleFast, which finds the header cells tagged with that hierarchy's members, builds
' or reuses a named grid style, and stamps it across the matching header column or row, with
' SetFontStyle rebuilding the style's font. The other public methods copy word-wrap flags, stored
' row heights and column widths onto the grid, offset by the result's fixed row and column counts,
' while the private helpers toggle clipboard copying and push the layout counts into the grid's
' own fields.
Imports System
Imports System.Runtime.InteropServices
Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Enumerations
Imports System.Collections.Generic
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryStaticResult
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult

#Region " Property "

#Region " Declaration "

#End Region

#End Region

#Region " Method "

#Region " Interface Method "

#Region " ITableResult "

        ''' <summary>
        ''' Row hierarchies are processed before column hierarchies. A hierarchy whose unique name
        ''' has no entry in HierarchyStyleCollection is skipped, so its header cells keep whatever
        ''' style they already had.
        ''' </summary>
        Public Sub SetHierarchyStyles( _
                        ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid _
                         ) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.SetHierarchyStyles
            For Each rowHH As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy In Me.RowHeirarchies
                If Me.HierarchyStyleCollection.ContainsKey(rowHH.HierarchyUniqueName) Then
                    DisplayTextAngleFast(MyGridControl, rowHH, True, Me.HierarchyStyleCollection(rowHH.HierarchyUniqueName), True)
                End If
            Next
            For Each columnHH As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy In Me.ColumnHeirarchies
                If Me.HierarchyStyleCollection.ContainsKey(columnHH.HierarchyUniqueName) Then
                    DisplayTextAngleFast(MyGridControl, columnHH, False, Me.HierarchyStyleCollection(columnHH.HierarchyUniqueName), True)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Applies one caller-supplied format string to a single hierarchy, bypassing the
        ''' HierarchyStyleCollection lookup used by SetHierarchyStyles.
        ''' </summary>
        Public Sub SetHierarchyStyle( _
                                        ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                                        ByVal IsRow As Boolean, _
                                        ByVal hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy, _
                                        ByVal hierarchyFormatString As String _
                        ) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult.SetHierarchyStyle
            DisplayTextAngleFast(MyGridControl, hh, IsRow, hierarchyFormatString, True)
        End Sub

#Region " Hidden Private Interface Method "

        ''' <summary>
        ''' Mutates the style passed in and returns that same object, so callers may use either the
        ''' argument or the result. The eight branches cover every combination of the three flags,
        ''' and each branch builds a fresh Font from the current name, size and unit. Any style flag
        ''' the old font had but that is not requested here is dropped; for example, a bold font
        ''' rebuilt with all flags False comes back Regular.
        ''' </summary>
        Private Function SetFontStyle( _
                        ByRef newstyle As CellStyle, ByVal bold As Boolean, ByVal underline As Boolean, ByVal italic As Boolean) As CellStyle
            Dim fs As New FontStyle

            Dim newfont As Font
            If bold AndAlso italic AndAlso underline Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Underline, newstyle.Font.Unit)
            ElseIf bold AndAlso italic Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Bold Or FontStyle.Italic, newstyle.Font.Unit)
            ElseIf bold AndAlso underline Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Bold Or FontStyle.Underline, newstyle.Font.Unit)
            ElseIf bold Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Bold, newstyle.Font.Unit)
            ElseIf italic AndAlso underline Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Italic Or FontStyle.Underline, newstyle.Font.Unit)
            ElseIf italic Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Italic, newstyle.Font.Unit)
            ElseIf underline Then
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Underline, newstyle.Font.Unit)
            Else
                newfont = New Font(newstyle.Font.Name, newstyle.Font.Size, FontStyle.Regular, newstyle.Font.Unit)
            End If
            ' Replacing the whole Font is required because System.Drawing.Font is immutable; its
            ' style cannot be changed in place.
            newstyle.Font = newfont

            Return newstyle
        End Function

#Region " Hidden Private Global Function "

        ''' <summary>
        ''' Format strings are semicolon-separated frames such as
        ''' "TextDirection:UP;ForeColor:-65536;Bold:YES". That example gives upward text, centre
        ''' alignment, an opaque red foreground (-65536 is 0xFFFF0000 as ARGB) and a bold font.
        ''' Frames with an unknown prefix, and values other than the exact upper-case keywords, are
        ''' ignored.
        ''' </summary>
        Private Sub DisplayTextAngleFast( _
                        ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, _
                        ByVal hh As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryStaticReportHierarchy, _
                        ByVal IsRow As Boolean, _
                        ByVal hierarchyFormatString As String, _
                        Optional ByVal MyIncludeData As Boolean = False _
                        )

            Dim NewLevelUniqueName As String = ""
            Dim OldQueryStaticReportHierarchy As QueryStaticReportHierarchy = Nothing
            ' The font flags start False on every call, so a reused style loses bold, italic or
            ' underline unless the current format string asks for it again. Colours and text
            ' direction, by contrast, stay on the reused style until a frame overwrites them.
            Dim mybold As Boolean = False
            Dim myitalic As Boolean = False
            Dim myunderline As Boolean = False

            Dim i, j As Integer
            i = -1
            j = -1
            ' Both branches depend on the header layout: the row branch reads row index
            ' mvarFixedRowCount, and the column branch loops over the fixed rows. With no fixed
            ' rows, nothing is styled.
            If Me.mvarFixedRowCount < 1 Then
                Exit Sub
            End If
            With MyGridControl
                .Redraw = False
                If IsRow Then
                    '______________________________________________________________________
                    ' 1. vegig megyunk az utolso fix row par oszlopan
                    ' es kikeressu a hh-hierarchiat tartalmazo oszlopot, 
                    For j = 0 To Me.mvarFixedColumnCount - 1
                        NewLevelUniqueName = ""
                        ' The exact-type test means only cells whose UserData is precisely a
                        ' QueryStaticReportMember count; empty cells and other tag types are
                        ' passed over.
                        If Not .GetUserData(Me.mvarFixedRowCount, j) Is Nothing AndAlso .GetUserData(Me.mvarFixedRowCount, j).GetType() Is GetType(QueryStaticReportMember) Then
                            Dim hhLevel As QueryStaticReportLevel = CType(.GetUserData(Me.mvarFixedRowCount, j), QueryStaticReportMember).QueryStaticReportLevel
                            OldQueryStaticReportHierarchy = hhLevel.QueryStaticReportHierarchy
                            If OldQueryStaticReportHierarchy.HierarchyUniqueName = hh.HierarchyUniqueName Then
                                i = j
                            End If
                            If i > -1 Then
                                Dim HeaderStyle As CellStyle
                                ' A grid-level TableColumnHeaderStyle, when present, is the base
                                ' for the new style; otherwise the matched cell's current style is
                                ' used.
                                If Not .Styles("TableColumnHeaderStyle") Is Nothing Then
                                    HeaderStyle = .Styles("TableColumnHeaderStyle")
                                Else
                                    HeaderStyle = .GetCellStyle(Me.mvarFixedRowCount, i)
                                End If

                                Dim tmpATS As CellStyle
                                ' The style name is keyed on the upper-cased hierarchy name, so
                                ' the same hierarchy reuses one style across calls. The row branch
                                ' uses a double underscore and the column branch a single one, so
                                ' row and column styles for one hierarchy never share a name.
                                If Not .Styles("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.HierarchyUniqueName.ToUpper) Is Nothing Then
                                    tmpATS = .Styles("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.HierarchyUniqueName.ToUpper())
                                Else
                                    tmpATS = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.HierarchyUniqueName.ToUpper, HeaderStyle)
                                    If Not .Styles("This_ATTRIBUTE_HIERARCHY_STYLE__" & hh.HierarchyUniqueName.ToUpper).Font Is Nothing Then
                                    End If
                                End If
                                If tmpATS Is Nothing Then
                                    Exit Sub
                                End If

                                Dim splitFromatString() As String
                                ' Each frame is matched by its prefix, and the value is the rest
                                ' of the frame after that prefix has been removed.
                                splitFromatString = Microsoft.VisualBasic.Split(hierarchyFormatString, ";")
                                If splitFromatString.Length < 1 Then
                                    Exit Sub
                                End If
                                Dim myValue As String = ""
                                For Each myframe As String In splitFromatString
                                    myValue = ""
                                    If myframe.StartsWith("TextDirection:") Then
                                        myValue = Replace(myframe, "TextDirection:", "")
                                        If myValue = "UP" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Up
                                            tmpATS.TextAlign = TextAlignEnum.CenterCenter
                                        ElseIf myValue = "HORIZONTAL" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Normal
                                            tmpATS.TextAlign = TextAlignEnum.LeftCenter
                                        ElseIf myValue = "DOWN" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Down
                                            tmpATS.TextAlign = TextAlignEnum.CenterCenter
                                        End If
                                    ElseIf myframe.StartsWith("ForeColor:") Then
                                        myValue = Replace(myframe, "ForeColor:", "")
                                        ' A value that CInt cannot convert, such as "red", throws
                                        ' inside the Try. The exception is swallowed, so the style
                                        ' keeps its previous colour and parsing continues with the
                                        ' next frame.
                                        Try
                                            Dim argb As Integer = CInt(myValue)
                                            Dim MyColor As System.Drawing.Color = System.Drawing.Color.FromArgb(argb)
                                            tmpATS.ForeColor = MyColor
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf myframe.StartsWith("BackColor:") Then
                                        myValue = Replace(myframe, "BackColor:", "")
                                        Try
                                            Dim argb As Integer = CInt(myValue)
                                            Dim MyColor As System.Drawing.Color = System.Drawing.Color.FromArgb(argb)
                                            tmpATS.BackColor = MyColor
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf myframe.StartsWith("Bold:") Then
                                        myValue = Replace(myframe, "Bold:", "")
                                        If myValue = "YES" Then
                                            mybold = True
                                        End If
                                    ElseIf myframe.StartsWith("Italic:") Then
                                        myValue = Replace(myframe, "Italic:", "")
                                        If myValue = "YES" Then
                                            myitalic = True
                                        End If
                                    ElseIf myframe.StartsWith("Underline:") Then
                                        myValue = Replace(myframe, "Underline:", "")
                                        If myValue = "YES" Then
                                            myunderline = True
                                        End If
                                    End If
                                Next
                                ' Arguments are passed as bold, underline, italic, which matches
                                ' SetFontStyle's parameter order.
                                tmpATS = SetFontStyle(tmpATS, mybold, myunderline, myitalic)
                                ' Covers data rows plus summary rows below the fixed header. For
                                ' example, 2 fixed rows, 10 data rows and 1 summary row style rows
                                ' 2 through 12 in column i.
                                For MyRowIndex As Integer = Me.FixedRowCount To Me.FixedRowCount + Me.RowCount + Me.SumRowCount - 1
                                    .SetCellStyle(MyRowIndex, i, tmpATS)
                                Next
                                Exit For
                            End If
                        End If
                    Next
                Else
                    ' Mirror of the row branch: the fixed header rows are scanned in the first
                    ' data column to find the header row that belongs to this hierarchy.
                    For l As Integer = 0 To Me.mvarFixedRowCount - 1
                        NewLevelUniqueName = ""
                        If Not .GetUserData(l, Me.FixedColumnCount) Is Nothing AndAlso .GetUserData(l, Me.FixedColumnCount).GetType() Is GetType(QueryStaticReportMember) Then
                            Dim hhLevel As QueryStaticReportLevel = CType(.GetUserData(l, Me.FixedColumnCount), QueryStaticReportMember).QueryStaticReportLevel
                            OldQueryStaticReportHierarchy = hhLevel.QueryStaticReportHierarchy
                            If OldQueryStaticReportHierarchy.HierarchyUniqueName = hh.HierarchyUniqueName Then
                                j = l
                            End If

                            If j > -1 Then
                                Dim HeaderStyle As CellStyle
                                ' Here the base is the grid-level TableRowHeaderStyle, or else the
                                ' matched header cell's own style.
                                If Not .Styles("TableRowHeaderStyle") Is Nothing Then
                                    HeaderStyle = .Styles("TableRowHeaderStyle")
                                Else
                                    HeaderStyle = .GetCellStyle(j, Me.FixedColumnCount)
                                End If

                                Dim tmpATS As CellStyle
                                If Not .Styles("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.HierarchyUniqueName.ToUpper) Is Nothing Then
                                    tmpATS = .Styles("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.HierarchyUniqueName.ToUpper())
                                Else
                                    tmpATS = .Styles.Add("This_ATTRIBUTE_HIERARCHY_STYLE_" & hh.HierarchyUniqueName.ToUpper, HeaderStyle)
                                End If
                                If tmpATS Is Nothing Then
                                    Exit Sub
                                End If

                                Dim splitFromatString() As String
                                splitFromatString = Microsoft.VisualBasic.Split(hierarchyFormatString, ";")
                                If splitFromatString.Length < 1 Then
                                    Exit Sub
                                End If
                                Dim myValue As String = ""
                                For Each myframe As String In splitFromatString
                                    myValue = ""
                                    If myframe.StartsWith("TextDirection:") Then
                                        myValue = Replace(myframe, "TextDirection:", "")
                                        If myValue = "UP" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Up
                                            tmpATS.TextAlign = TextAlignEnum.CenterCenter
                                        ElseIf myValue = "HORIZONTAL" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Normal
                                            ' Unlike the row branch, horizontal text is centred
                                            ' here.
                                            tmpATS.TextAlign = TextAlignEnum.CenterCenter
                                        ElseIf myValue = "DOWN" Then
                                            tmpATS.TextDirection = TextDirectionEnum.Down
                                            tmpATS.TextAlign = TextAlignEnum.CenterCenter
                                        End If
                                    ElseIf myframe.StartsWith("ForeColor:") Then
                                        myValue = Replace(myframe, "ForeColor:", "")
                                        Try
                                            Dim argb As Integer = CInt(myValue)
                                            Dim MyColor As System.Drawing.Color = System.Drawing.Color.FromArgb(argb)
                                            tmpATS.ForeColor = MyColor
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf myframe.StartsWith("BackColor:") Then
                                        myValue = Replace(myframe, "BackColor:", "")
                                        Try
                                            Dim argb As Integer = CInt(myValue)
                                            Dim MyColor As System.Drawing.Color = System.Drawing.Color.FromArgb(argb)
                                            tmpATS.BackColor = MyColor
                                        Catch ex As System.Exception
                                        End Try
                                    ElseIf myframe.StartsWith("Bold:") Then
                                        myValue = Replace(myframe, "Bold:", "")
                                        If myValue = "YES" Then
                                            mybold = True
                                        End If
                                    ElseIf myframe.StartsWith("Italic:") Then
                                        myValue = Replace(myframe, "Italic:", "")
                                        If myValue = "YES" Then
                                            myitalic = True
                                        End If
                                    ElseIf myframe.StartsWith("Underline:") Then
                                        myValue = Replace(myframe, "Underline:", "")
                                        If myValue = "YES" Then
                                            myunderline = True
                                        End If
                                    End If
                                Next
                                tmpATS = SetFontStyle(tmpATS, mybold, myunderline, myitalic)
                                ' Covers data columns plus summary columns. For example, 3 fixed
                                ' columns, 8 data columns and 2 summary columns style columns 3
                                ' through 12 on header row j.
                                For MyColIndex As Integer = Me.FixedColumnCount To Me.FixedColumnCount + Me.ColumnCount + Me.SumColumnCount - 1
                                    .SetCellStyle(j, MyColIndex, tmpATS)
                                Next
                                Exit For
                            End If

                        End If
                    Next
                End If
            End With

        End Sub

#End Region

#End Region

#End Region

#End Region

#End Region

#Region " Outside Of the Inteface Method "

        ''' <summary>
        ''' SetWrap is compared case-sensitively, so only "TRUE" turns wrapping on; "true", "True"
        ''' or Nothing all give False.
        ''' </summary>
        Public Sub SetColumnWrap(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal SetWrap As String)


            '_____________________________________________________________________
            ' egyszer meg kell vagyni es beallitjuk a wrap-ot az UI funkcion hasznalt stilusokra
            Dim TableColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim TableRowHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim TableExtraColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            ' The row header style returned here gets wrapping regardless of SetWrap.
            TableRowHeaderStyle.WordWrap = True

            Dim MyWrap As Boolean = False
            If SetWrap = "TRUE" Then
                MyWrap = True
            End If
            ' Only the column header and extra column header entries in the grid's style
            ' collection follow SetWrap; every other style is left as it is.
            For Each st As CellStyle In MyGridControl.Styles
                If st.Name = "TableColumnHeaderStyle" Then
                    st.WordWrap = MyWrap
                ElseIf st.Name = "TableExtraColumnHeaderStyle" Then
                    st.WordWrap = MyWrap
                End If
            Next
        End Sub

        ''' <summary>
        ''' Same pattern as SetColumnWrap, applied to the row header and extra row header style
        ''' names; only the exact string "TRUE" enables wrapping.
        ''' </summary>
        Public Sub SetRowWrap(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal SetWrap As String)

            '_____________________________________________________________________
            ' egyszer meg kell vagyni es beallitjuk a wrap-ot az UI funkcion hasznalt stilusokra
            Dim TableColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
            Dim TableRowHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableRowHeaderStyle")
            Dim TableExtraColumnHeaderStyle As CellStyle = StyleFixedCol(MyGridControl, "TableExtraColumnHeaderStyle")
            TableRowHeaderStyle.WordWrap = True

            Dim MyWrap As Boolean = False
            If SetWrap = "TRUE" Then
                MyWrap = True
            End If
            ' This loop runs after the unconditional True above, so the collection entry named
            ' TableRowHeaderStyle ends up with the SetWrap value.
            For Each st As CellStyle In MyGridControl.Styles
                If st.Name = "TableRowHeaderStyle" Then
                    st.WordWrap = MyWrap
                ElseIf st.Name = "TableExtraRowHeaderStyle" Then
                    st.WordWrap = MyWrap
                End If
            Next

        End Sub


        ''' <summary>
        ''' Stored heights are keyed by data-row index and shifted by GridRowNumberCorrection to
        ''' reach grid rows. For example, key 0 with a correction of 2 sets grid row 2.
        ''' </summary>
        Public Sub SetHeaderRowHeight(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)
            Dim myRowheightEnumerator As IEnumerator
            If RowHeightCollection.Count > 0 Then
                myRowheightEnumerator = RowHeightCollection.GetEnumerator
                ' Any exception ends the loop and is swallowed, so heights after the failing entry
                ' are not applied.
                Try

                    While myRowheightEnumerator.MoveNext
                        Dim myRowCollectionItem As KeyValuePair(Of Integer, Integer) = myRowheightEnumerator.Current
                        ' Entries that would land past the last grid row are skipped instead of
                        ' indexing out of range.
                        If myRowCollectionItem.Key + Me.GridRowNumberCorrection > mygridcontrol.Rows.Count - 1 Then
                            Continue While
                        End If
                        If Not mygridcontrol.Rows(myRowCollectionItem.Key + Me.GridRowNumberCorrection) Is Nothing Then
                            mygridcontrol.Rows(myRowCollectionItem.Key + Me.GridRowNumberCorrection).Height = myRowCollectionItem.Value
                        End If
                    End While
                Catch ex As Exception
                End Try
            End If

            ' The extended row-height setting runs after the stored heights, only when TurnOn is
            ' True and DoWeHaveRowheight holds.
            If TurnOn Then
                If DoWeHaveRowheight Then
                    SetTableExtendedTableProperties_SetRowHeight(mygridcontrol)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Stored widths are keyed by data-column index and shifted by FixedColumnCount. For
        ''' example, key 3 with 2 fixed columns sets grid column 5. Keys beyond the last column are
        ''' skipped, and an exception stops the remaining entries.
        ''' </summary>
        Public Sub SetColumnsWidth(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)
            Dim myRowheightEnumerator As IEnumerator
            If ColumnWidthCollection.Count > 0 Then
                myRowheightEnumerator = ColumnWidthCollection.GetEnumerator
                Try

                    While myRowheightEnumerator.MoveNext
                        Dim myRowCollectionItem As KeyValuePair(Of Integer, Integer) = myRowheightEnumerator.Current
                        If myRowCollectionItem.Key + Me.FixedColumnCount > mygridcontrol.Cols.Count - 1 Then
                            Continue While
                        End If
                        If Not mygridcontrol.Cols(myRowCollectionItem.Key + Me.FixedColumnCount) Is Nothing Then
                            mygridcontrol.Cols(myRowCollectionItem.Key + Me.FixedColumnCount).Width = myRowCollectionItem.Value
                        End If
                    End While
                Catch ex As Exception
                End Try
            End If
        End Sub

        ''' <summary>
        ''' When on, clipboard copy is handled by the grid itself and copies cell data only; when
        ''' off, both automatic handling and the copy mode are disabled.
        ''' </summary>
        Private Sub SetGridClipBoard(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid, ByVal TurnOn As Boolean)
            If TurnOn Then
                mygridcontrol.AutoClipboard = True
                mygridcontrol.ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.DataOnly
            Else
                mygridcontrol.AutoClipboard = False
                mygridcontrol.ClipboardCopyMode = C1.Win.C1FlexGrid.ClipboardCopyModeEnum.None
            End If
        End Sub


        ''' <summary>
        ''' The direct cast throws InvalidCastException unless the grid is a
        ''' GarroTix.WinForms.MultiSelectFlexGrid. The fixed, data and summary counts are copied so
        ''' the grid can work out where data and summary cells lie.
        ''' </summary>
        Private Sub SetFlexCalc(ByRef mygridcontrol As C1.Win.C1FlexGrid.C1FlexGrid)
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumCol = mvarSumColumnCount
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarSumRow = mvarSumRowCount

            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedCol = mvarFixedColumnCount
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarFixedRow = mvarFixedRowCount
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataCol = mvarColumnCount
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).mvarDataRow = mvarRowCount

            ' Data begins immediately after the fixed header, so the first data row and column
            ' indexes equal the fixed counts.
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataColumn = mvarFixedColumnCount
            CType(mygridcontrol, GarroTix.WinForms.MultiSelectFlexGrid).FirstDataRow = mvarFixedRowCount
        End Sub

#End Region

    End Class
End Namespace
