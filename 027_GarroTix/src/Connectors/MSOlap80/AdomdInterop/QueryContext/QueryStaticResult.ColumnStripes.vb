' Paints column stripes onto a C1FlexGrid report by restyling the header and data cells of chosen
' columns with a given back and fore color. One routine switches the stripe on or off whenever the
' member in a header row changes between adjacent columns. The other stripes columns at a fixed
' interval. Both reuse named grid styles keyed by a prefix plus the cell's format, adding a style
' based on the cell's current one when the key is new. Both set the DidWeHaveStripesCol flag when
' they touch a header cell. Errors inside either routine are caught and dropped, so a failure can
' leave the grid partly striped.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ADODBMetadata

Imports System.Drawing
Imports System.Windows.Forms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryStaticResult
    Implements ITableResult
#Region "Properties"
#Region "Properties_Styles"

#Region "Table_Dimension_Member_Style(Bold,Italic,backcolor,forecolor)..."
#Region "Public Properties"
#Region "CellsPercents"
#End Region

#End Region
#End Region
#End Region

#End Region

#Region "StripesCodes"

    ''' <summary>
    ''' Stripes groups of adjacent data columns that share the same member in header row
    ''' StripesHierarchyStart_Col - 1, switching the stripe on or off at each change of member. Type
    ''' is folded into the style keys so different stripe kinds get separate named styles.
    ''' </summary>
    Private Sub StripesDoWorkH_Col(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As Color, ByVal Fcolor As Color, Optional ByVal Type As String = "")
        Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU_CaptionsColumn As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU_Studio_data As C1.Win.C1FlexGrid.CellStyle
        Dim ss = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
        MyCellStyleBU_CaptionsColumn = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
        MyCellStyleBU_Studio_data = StyleData(MyGridControl, "DataStyle")

        Dim NRMS_IsEvenRow As Boolean = False
        Dim NRMS_IsEvenRowVal As Boolean = False
        Dim StripesHierarchyStart_Col_Minus1 As Integer = StripesHierarchyStart_Col - 1
        Dim NRMS_member As String = ""
        Dim NRMS_lastmember As String = ""
        Try

            ' Seeds the last member from the first data column, so that column matches itself, no
            ' toggle happens, and the first group stays unstriped.
            If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount) Is QueryStaticReportMember Then
                Dim Amember As QueryStaticReportMember = CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, mvarFixedColumnCount), QueryStaticReportMember)
                NRMS_lastmember = Amember.MemberUniqueName
            End If


            For Cee = mvarFixedColumnCount To (mvarFixedColumnCount + ColumnCount - 1)

                ' A column whose header cell holds no QueryStaticReportMember keeps the previous
                ' member name, so it joins the preceding group. For example, members A, A, B,
                ' (none), C give stripe states off, off, on, on, off.
                If TypeOf MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, Cee) Is QueryStaticReportMember Then
                    Dim Amember As QueryStaticReportMember = CType(MyGridControl.GetUserData(StripesHierarchyStart_Col - 1, Cee), QueryStaticReportMember)
                    NRMS_member = Amember.MemberUniqueName
                End If

                If NRMS_member <> NRMS_lastmember Then
                    NRMS_IsEvenRow = Not NRMS_IsEvenRow
                    NRMS_lastmember = NRMS_member
                End If

                If NRMS_IsEvenRow Then
                    ' Runs only once, for the single header row that holds the members.
                    For Rey As Integer = StripesHierarchyStart_Col - 1 To StripesHierarchyStart_Col - 1
                        DidWeHaveStripesCol = True
                        MyCellStyleBU = MyGridControl.GetCellStyle(Rey, Cee)


                        ' Header cells without their own style fall back to the column-header
                        ' style; if that is also missing, the cell is left as it is.
                        If MyCellStyleBU Is Nothing Then MyCellStyleBU = MyCellStyleBU_CaptionsColumn


                        If MyCellStyleBU Is Nothing Then
                        Else
                            ' One named style per Type serves the striped header cells. The first
                            ' time, it is added from the current cell's style; later, it is passed
                            ' together with that style to CellStyleClone.
                            If Not MyGridControl.Styles("NRMS_xdataHC_R_" & Type & "_C_") Is Nothing Then
                                MyCellStyle = MyGridControl.Styles("NRMS_xdataHC_R_" & Type & "_C_")
                                MyCellStyle = CellStyleClone(MyCellStyle, MyCellStyleBU)
                            Else
                                MyCellStyle = MyGridControl.Styles.Add("NRMS_xdataHC_R_" & Type & "_C_", MyCellStyleBU)
                            End If
                            MyCellStyle.BackColor = Bcolor
                            MyCellStyle.ForeColor = Fcolor
                            MyGridControl.SetCellStyle(Rey, Cee, MyCellStyle)
                        End If

                    Next
                    MyCellStyleBU = Nothing
                    For Rey As Integer = FixedRowCount To (FixedRowCount + RowCount - 1)
                        MyCellStyleBU = MyGridControl.GetCellStyle(Rey, Cee)


                        ' Data cells with no style of their own are skipped and stay unstriped.
                        If MyCellStyleBU Is Nothing Then
                            Dim bu As Integer = 0
                        Else

                            ' A missing format is written back as an empty string on the cell's
                            ' style so the key below can be built; for example, Format "N2" and
                            ' Type "X" give the key NRMS_xdata_xdataC_RD_N2X_C_.
                            If MyCellStyleBU.Format Is Nothing Then MyCellStyleBU.Format = ""
                            If Not MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + Type + "_C_") Is Nothing Then
                                MyCellStyle = MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + Type + "_C_")
                                MyCellStyle = CellStyleClone(MyCellStyle, MyCellStyleBU)
                            Else
                                MyCellStyle = MyGridControl.Styles.Add("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + Type + "_C_", MyCellStyleBU)
                            End If
                            MyCellStyle.BackColor = Bcolor
                            MyCellStyle.ForeColor = Fcolor
                            MyGridControl.SetCellStyle(Rey, Cee, MyCellStyle)
                        End If

                    Next

                End If



            Next

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Stripes every StripesStep_Col-th data column starting at offset StripesColStart, without
    ''' looking at members. For example, with one fixed column, StripesColStart 2 and
    ''' StripesStep_Col 2, grid columns 2, 4, 6 and so on up to the last data column are striped.
    ''' </summary>
    Private Sub StripesDoWork_Columns(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Bcolor As Color, ByVal Fcolor As Color, Optional ByVal Type As String = "")
        Dim MyCellStyle As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU_CaptionsColumn As C1.Win.C1FlexGrid.CellStyle
        Dim MyCellStyleBU_Studio_data As C1.Win.C1FlexGrid.CellStyle
        Dim ss = StyleFixedRow(MyGridControl, "TableRowHeaderStyle")
        MyCellStyleBU_CaptionsColumn = StyleFixedCol(MyGridControl, "TableColumnHeaderStyle")
        MyCellStyleBU_Studio_data = StyleData(MyGridControl, "DataStyle")
        Try

            For Cee = (mvarFixedColumnCount + (StripesColStart - 1)) To (mvarFixedColumnCount + ColumnCount - 1) Step StripesStep_Col


                ' Unlike the member-based routine, every header row from StripesHierarchyStart_Col
                ' - 1 down to the last fixed row is restyled.
                For Rey As Integer = StripesHierarchyStart_Col - 1 To FixedRowCount - 1
                    DidWeHaveStripesCol = True
                    MyCellStyleBU = MyGridControl.GetCellStyle(Rey, Cee)


                    If MyCellStyleBU Is Nothing Then MyCellStyleBU = MyCellStyleBU_CaptionsColumn


                    If MyCellStyleBU Is Nothing Then
                    Else
                        ' Header keys here do not include Type, so all interval-striped header
                        ' cells share one named style.
                        If Not MyGridControl.Styles("NRMS_xdataHC_R__C_") Is Nothing Then
                            MyCellStyle = MyGridControl.Styles("NRMS_xdataHC_R__C_")
                            MyCellStyle = CellStyleClone(MyCellStyle, MyCellStyleBU)
                        Else
                            MyCellStyle = MyGridControl.Styles.Add("NRMS_xdataHC_R__C_", MyCellStyleBU)
                        End If
                        MyCellStyle.BackColor = Bcolor
                        MyCellStyle.ForeColor = Fcolor
                        MyGridControl.SetCellStyle(Rey, Cee, MyCellStyle)
                    End If

                Next
                MyCellStyleBU = Nothing
                For Rey As Integer = FixedRowCount To (FixedRowCount + RowCount - 1)
                    MyCellStyleBU = MyGridControl.GetCellStyle(Rey, Cee)


                    ' Unstyled data cells are skipped; the rest get a named style keyed by their
                    ' format alone.
                    If MyCellStyleBU Is Nothing Then
                        Dim bu As Integer = 0
                    Else

                        If MyCellStyleBU.Format Is Nothing Then MyCellStyleBU.Format = ""
                        If Not MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + "_C_") Is Nothing Then
                            MyCellStyle = MyGridControl.Styles("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + "_C_")
                            MyCellStyle = CellStyleClone(MyCellStyle, MyCellStyleBU)
                        Else
                            MyCellStyle = MyGridControl.Styles.Add("NRMS_xdata_xdataC_RD_" & MyCellStyleBU.Format + "_C_", MyCellStyleBU)
                        End If
                        MyCellStyle.BackColor = Bcolor
                        MyCellStyle.ForeColor = Fcolor
                        MyGridControl.SetCellStyle(Rey, Cee, MyCellStyle)
                    End If

                Next

            Next


        Catch ex As Exception
        End Try

    End Sub

#End Region

End Class
End Namespace
