Imports Microsoft.AnalysisServices.AdomdClient

Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
Partial Public Class QueryTableResult
    Inherits QueryResult

    Implements ITableResult

#Region " Data fields (members) "

#End Region

#Region " Methods "

    ' Formats a grid cell by using the cell properties returned by the OLAP provider.
    '  The back color, fore color and format properties are read by their property index.
    '  Cells with the same property values and measure share one named grid style.
    Private Function ReturnCellPropertiesStyle(ByRef MyGridControl As C1FlexGrid, _
                                               ByVal myStyle As CellStyle, _
                                               ByVal myTableCell As Cell, _
                                               ByVal ImaLiCellBackColor As Boolean, _
                                               ByVal ImaLiCellForeColor As Boolean, _
                                               ByVal ImaLiCellFormat As Boolean, ByVal QMname As String) As CellStyle
        Dim tmpStyle As CellStyle = myStyle

        Dim MyNewStyle As CellStyle
        Dim sStyle As String = ""
        Dim myIndexValue As Integer = 0
        Dim sFormat As String = ""
        Try
            ' *******  Back color of the cell as sent by the server.
            If ImaLiCellBackColor AndAlso Not (myTableCell.CellProperties(BackColorIndex).Value Is Nothing) Then
                myIndexValue = CInt(myTableCell.CellProperties(BackColorIndex).Value)
                sStyle &= "B" & myIndexValue.ToString
            End If
            If ImaLiCellForeColor AndAlso Not (myTableCell.CellProperties(ForeColorIndex).Value Is Nothing) Then
                myIndexValue = CInt(myTableCell.CellProperties(ForeColorIndex).Value)
                sStyle &= "F" & myIndexValue.ToString
            End If
            ' *******  Define format string or type
            Try

                If ImaLiCellFormat AndAlso Not (myTableCell.CellProperties(FormatIndex).Value Is Nothing) Then
                    sFormat = ProvjeriFormatQTR( _
                                                        CStr(myTableCell.CellProperties(FormatIndex).Value _
                                                    ))
                    sStyle &= sFormat
                End If
            Catch ex As Exception

            End Try

            ' *******  Reuse the style with the same properties when the grid already has it
            If Not (MyGridControl.Styles("This_C_P_" & sStyle & "_" & QMname) Is Nothing) Then
                MyNewStyle = MyGridControl.Styles("This_C_P_" & sStyle & "_" & QMname)
            Else
                MyNewStyle = MyGridControl.Styles.Add("This_C_P_" & sStyle & "_" & QMname, tmpStyle)
                ' The style passed in is shared by other cells, so only the new style takes the
                ' cell's colours and format.
                If ImaLiCellBackColor AndAlso Not (myTableCell.CellProperties(BackColorIndex).Value Is Nothing) Then MyNewStyle.BackColor = VratiServerskuBoju(myTableCell, MyNewStyle, BackColorIndex)
                If ImaLiCellForeColor AndAlso Not (myTableCell.CellProperties(ForeColorIndex).Value Is Nothing) Then MyNewStyle.ForeColor = VratiServerskuBoju(myTableCell, MyNewStyle, ForeColorIndex)
                If sFormat <> "" Then MyNewStyle.Format = sFormat
            End If

            Return MyNewStyle
        Catch ex As Exception
        End Try
        ' Reached only after an exception, in which case the style passed in is returned.
        Return myStyle

    End Function ' formats grid cell active region

#Region "Format QTR"
    ' Translates the named formats of the server (Standard, Percent, Currency, General,
    '  Number and String) into format strings of the grid. Other formats are returned unchanged.
    ' REMARK: If measure is modelled as string, than format need not to be set.
    Private Function ProvjeriFormatQTR(ByVal MyMeasureFormat As String) As String
        ' Null gives an empty format, so no format is applied.
        If MyMeasureFormat Is Nothing Then Return ""
        ' Names are matched without regard to case.
        If MyMeasureFormat.ToUpper = "STANDARD" Then
            MyMeasureFormat = "#,##0.00"
            GoTo ProvjeriQTR
        End If
        If MyMeasureFormat.ToUpper = "PERCENT" Then
            MyMeasureFormat = "0.00%"
            GoTo ProvjeriQTR
        End If
        ' "P" is treated the same as "Percent".
        If MyMeasureFormat.ToUpper = "P" Then
            MyMeasureFormat = "0.00%"
            GoTo ProvjeriQTR
        End If
        If MyMeasureFormat.ToUpper = "CURRENCY" Then
            ' "c" is used only when the current culture has no currency symbol. Otherwise the
            ' symbol is quoted after the number, e.g. 1234.5 with "$" shows "1,234.50 $".
            MyMeasureFormat = "c"
            If Not System.String.IsNullOrEmpty(System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol) Then
                MyMeasureFormat = "#,#0.00 """ & _
                System.Globalization.CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol & """"
            End If
            GoTo ProvjeriQTR
        End If
        If MyMeasureFormat.ToUpper = "GENERAL" Then
            MyMeasureFormat = "g"
        ElseIf MyMeasureFormat.ToUpper = "NUMBER" Then
            MyMeasureFormat = "n"
        ElseIf MyMeasureFormat.ToUpper = "STRING" Then
            ' A String measure gets an empty format, so its values are shown as they are.
            MyMeasureFormat = ""
        End If
ProvjeriQTR:

        Return MyMeasureFormat
    End Function
#End Region

#Region " Grid Pairing "

    ' ********  Sets the data type and format of a grid column from its measure.
    ' REMARK: When the column is neither a non-formatted value column nor formatted by
    '  cell properties, its cells use string as data type and no format is set.
    Private Sub SetFilterViewPartialAndSimple(ByRef myGridControl As C1FlexGrid, ByVal myGridColumn As Integer, ByVal myQueryMeasure As QueryMeasure)
        ' Any failure leaves the column's data type and format unchanged.
        Try
            If IsNonFormatedValue Then
                ' Grid columns define the format and data type of its cells.
                myGridControl.Cols(myGridColumn).DataType = myQueryMeasure.MeasureSystemType
                myGridControl.Cols(myGridColumn).Format = myQueryMeasure.FormatStringToUse
            ElseIf Not IsNonFormatedValue AndAlso ImaLiCellFormat Then
                ' Grid columns define the format and data type of its cells.
                myGridControl.Cols(myGridColumn).DataType = myQueryMeasure.MeasureSystemType
                myGridControl.Cols(myGridColumn).Format = myQueryMeasure.FormatStringToUse
            Else
                ' Grid columns define the format and data type of its cells.
                myGridControl.Cols(myGridColumn).DataType = GetType(System.String)
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub SetFilterViewExcelMode(ByRef myGridControl As C1FlexGrid)
        Try
            If (CPColumnQueryHierarchies Is Nothing) Then GoTo EndOfMethod
            If (CPColumnQueryHierarchies.Count = 0) Then GoTo EndOfMethod
            If Me.DoIHaveColNumbers Then
            ElseIf Not IsNonFormatedValue AndAlso ImaLiCellFormat Then
            End If
EndOfMethod:
        Catch ex As Exception
        End Try
    End Sub

    ' Sets the short format string of each measure of the result.
    Private Sub FormatStringShortQM(ByVal QMS As QueryMeasures)
        Dim thousand As Double = 0
        Dim million As Double = 0
        Dim ands As String = ""
        ' Each measure of this result gets its short format from MeasureFormatStringShort.
        For Each CurrentMeasure As QueryMeasure In Me.QueryMeasures
            CurrentMeasure.FormatStringShort = MeasureFormatStringShort(CurrentMeasure)
        Next

    End Sub

    ' Converts the color value sent by the server into a color.
    Private Function VratiServerskuBoju(ByVal mytablecell As Cell, ByVal cs As CellStyle, ByVal Index As Integer) As System.Drawing.Color


        Dim intvalue As Integer = CInt(mytablecell.CellProperties(Index).Value)
        Dim R As Integer = 0
        Dim G As Integer = 0
        Dim b As Integer = 0

        ' Then return color
        If intvalue = 0 Then Return System.Drawing.Color.FromArgb(255, 0, 0, 0)

        Dim backRed As Integer = 0
        Dim backGreen As Integer = 0
        Dim bachBlue As Integer = 0
        Dim backAplha As Integer = 0
        R = 0
        G = 0
        b = 0
        backRed = 0
        backGreen = 0
        bachBlue = 0
        backAplha = 0
        ' The server packs the color as blue * 65536 + green * 256 + red, so the top part read
        ' here becomes the blue channel and the low byte the red one. For example, 255 gives red
        ' (255, 0, 0) and 131072 gives blue 2.
        G = CInt(intvalue / 65536)
        backGreen = G
        ' CInt rounds to nearest, so the quotient can come out one too high. A single decrement
        ' turns it into the floor, because rounding never goes below the floor for a non-negative
        ' value.
        If backGreen * 256 * 256 > intvalue Then backGreen -= 1

        R = CInt(intvalue - backGreen * 256 * 256)
        G = CInt(R / 256)
        backRed = G
        If backRed * 256 > R Then backRed -= 1

        bachBlue = CInt(R - backRed * 256)
        backAplha = bachBlue

        ' FromArgb throws for any part above 255, so values of 16777216 or more, or negative ones,
        ' fail here. The caller then catches this and keeps its original style.
        Return System.Drawing.Color.FromArgb(255, backAplha, backRed, backGreen)


    End Function

#End Region
#End Region

End Class
End Namespace
