' These methods set C1FlexGrid column formats and cell styles for measure values in a query result
' grid. Most of them look up a style in the grid's Styles collection under a prefix plus the
' measure name, create it from a base style when absent, and set its Format from the QueryMeasure.
' They then assign the style to the cell and grow the row to fit the style's font plus
' RowHeightConstant. Styles are keyed by prefix and measure name, so all cells of one measure
' under one prefix share a single style object, and a format set through one cell shows in all of
' them. Every method catches its exceptions and reports them through ErrorMessage instead of
' throwing.
Option Strict Off
Option Explicit On

Imports Microsoft.AnalysisServices.AdomdClient
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CustomEventArgs
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.TableLayout
Imports GarroTix.WinForms.DockingManager
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Common.Tooltips
Imports System.Drawing
Imports GarroTix.WinForms.ChartsAndGraphs
Imports GarroTix.WinForms.CP3
Imports C1.C1Preview
Imports C1.Win.C1FlexGridPrintable
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CalculatedMember
Imports GarroTix.WinForms.ChartsAndGraphs2D.C1GraphSpecificObjects
Imports GarroTix.WinForms.ChartsAndGraphs3D
Imports GarroTix.WinForms.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.My.Resources
Imports GarroTix.Connectors.MSOlap80.AttributeValues.Parser
Imports System
Imports GarroTix.Connectors.MSOlap80.Constants
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Drawing.Printing
Imports GarroTix.Orion.Core
Imports GarroTix.Orion
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.SortTypeAndMeasureIndexClass
Imports System.Globalization.CultureInfo
Namespace Connectors.MSOlap80.AdomdInterop.QueryContext
    Partial Public Class QueryTableResult
        Inherits QueryResult
        Implements ITableResult
        ''' <summary>
        ''' Formats the extra columns to the right of the data columns by finding the measure named
        ''' in each column's header. StringFormat picks the format: "%" gives percent, "I" gives
        ''' whole numbers, and any other value, including the default, uses the measure's
        ''' FormatStringOriginal.
        ''' </summary>
        Private Sub RightExtraColumnFilterFormatStyle(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal Row As Integer, ByVal Column As Integer, ByVal MyStyle As C1.Win.C1FlexGrid.CellStyle, ByVal Myfound As Boolean, ByVal mysum As Double, ByVal mycount As Double, Optional ByVal StringFormat As String = "My_Right_Corner_Style")
            Try
                Dim measureID As Integer = mvarColumnCount + mvarFixedColumnCount
                ' Example: 2 fixed columns, 5 data columns and 3 sum columns give columns 7
                ' through 9. With no sum columns the end index is below the start index, so the
                ' loop does nothing.
                Dim measureID2 As Integer = mvarColumnCount + mvarFixedColumnCount + mvarSumColumnCount - 1
                Dim valToBoundTo As String

                Dim cStyle As C1.Win.C1FlexGrid.CellStyle
                Dim usedMeasure As QueryMeasure
                Dim i As Integer
                Dim tempQM As QueryMeasure
                For i = measureID To measureID2
                    ' The measure name is the header text in the last fixed row minus its final
                    ' three characters, so a 10-character header yields its first 7. A header
                    ' shorter than three characters makes Substring throw, which ends the whole
                    ' loop in the Catch below.
                    valToBoundTo = MyGrid(mvarFixedRowCount - 1, i).ToString().Substring(0, MyGrid(mvarFixedRowCount - 1, i).ToString().Length - 3)
                    cStyle = MyStyle
                    ' The unique-name form "[Measures].[name]" is tried first. The caption search
                    ' below is only reached when this lookup returns Nothing.
                    usedMeasure = QueryMeasures(String.Format("[Measures].[{0}]", valToBoundTo))
                    If usedMeasure Is Nothing Then
                        For Each tempQM In QueryMeasures
                            If valToBoundTo = tempQM.MeasureCaption Then
                                usedMeasure = tempQM
                                Exit For
                            End If
                        Next
                    End If
                    If Not usedMeasure Is Nothing Then
                        ' Every branch also copies the measure's system type to the column, so the
                        ' grid formats the values as numbers rather than text.
                        If StringFormat = "%" Then
                            MyGrid.Cols(i).DataType = usedMeasure.MeasureSystemType
                            MyGrid.Cols(i).Format = "#,#0.00%"
                        ElseIf StringFormat = "I" Then
                            MyGrid.Cols(i).DataType = usedMeasure.MeasureSystemType
                            MyGrid.Cols(i).Format = "#,###"
                        Else
                            MyGrid.Cols(i).DataType = usedMeasure.MeasureSystemType
                            MyGrid.Cols(i).Format = usedMeasure.FormatStringOriginal
                        End If
                    Else
                        ' A header that matches no measure by unique name or caption turns the
                        ' column into plain text with no format.
                        MyGrid.Cols(i).DataType = GetType(String)
                        MyGrid.Cols(i).Format = ""
                    End If
                Next
            Catch ex As Exception
                ' Columns handled before the failure keep their new type and format; later columns
                ' are left unchanged.
                ErrorMessage("RightCorner Style", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' Returns the shared style for this prefix and measure, creating it as a copy of
        ''' ThisBaseStyle the first time. Unlike the Set methods it does not attach the style to any
        ''' cell; the caller does that. It returns Nothing if the lookup or the creation fails.
        ''' </summary>
        Private Function ReturnCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal ThisBaseStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_") As C1.Win.C1FlexGrid.CellStyle
            Dim cstyle As C1.Win.C1FlexGrid.CellStyle = Nothing
            Try
                If Not ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                    cstyle = (ThisGrid.Styles(StyleStrig & ThisQM.MeasureName))
                Else
                    cstyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, ThisBaseStyle)
                End If
                ' The format is rewritten on every call, so a changed FormatStringToUse reaches
                ' all cells already using this style.
                cstyle.Format = ThisQM.FormatStringToUse
                ' The row only ever grows here. Example: a style with a 16-pixel font on a
                ' 15-pixel row raises that row to 16 plus RowHeightConstant, while a taller row is
                ' left as it is.
                If (cstyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cstyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("Return Cell Style", ex.Message, " ")
            End Try
            Return cstyle
        End Function
        ''' <summary>
        ''' Edits the style already attached to the cell instead of a per-measure named style. Any
        ''' other cell that shares that style object picks up the same format.
        ''' </summary>
        Private Sub GetAndSetCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                Dim cStyle As C1.Win.C1FlexGrid.CellStyle
                cStyle = ThisGrid.GetCellStyle(Row, Column)
                ' Only cells that already carry a style are changed. When GetCellStyle returns
                ' Nothing, the method does nothing.
                If Not cStyle Is Nothing Then
                    If ThisQM.FormatStringToUse <> "" Then
                        cStyle.Format = ThisQM.FormatStringToUse
                    Else
                        If ThisQM.IsNumeric Then
                            cStyle.Format = ThisQM.FormatStringToUse
                        Else
                            cStyle.Format = ""
                        End If
                    End If
                    ThisGrid.SetCellStyle(Row, Column, cStyle)
                    If (cStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                        ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
                    End If
                End If
            Catch ex As Exception
                ErrorMessage("GetAndSetCellStyle", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' Gives the cell its own copy of its current style, named "First_" plus the style name
        ''' plus the measure name. For example, style "Normal" with measure "Sales" gives
        ''' "First_NormalSales", so each pairing of style and measure gets its own copy.
        ''' </summary>
        Private Sub GetAndSetFirstCSDifference(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, Optional ByVal StyleStrig As String = "My_Style_")
            Dim cStyle, fcStyle As C1.Win.C1FlexGrid.CellStyle
            Dim CurrentCellName As String = ""
            Try
                cStyle = ThisGrid.GetCellStyle(Row, Column)
                If Not cStyle Is Nothing Then
                    CurrentCellName = cStyle.Name
                    If Not ThisGrid.Styles("First_" & CurrentCellName & ThisQM.MeasureName) Is Nothing Then
                        fcStyle = ThisGrid.Styles("First_" & CurrentCellName & ThisQM.MeasureName)
                    Else
                        fcStyle = ThisGrid.Styles.Add("First_" & CurrentCellName & ThisQM.MeasureName, cStyle)
                    End If
                    If ThisQM.FormatStringToUse <> "" Then
                        fcStyle.Format = ThisQM.FormatStringToUse
                    Else
                        ' "n" is the standard .NET number format with group separators, used when
                        ' the measure supplies no format. This method does not adjust the row
                        ' height.
                        fcStyle.Format = "n"
                    End If
                    ' The cell is switched to the copy, so the original style and the other cells
                    ' that use it keep their format.
                    ThisGrid.SetCellStyle(Row, Column, fcStyle)
                End If
            Catch ex As Exception
                ErrorMessage("GetAndSet First CS Difference", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' When the named style already exists, this call's colors, alignment and text direction
        ''' are copied onto it, so the most recent caller sets the look of every cell of that
        ''' measure. The font and other properties stay as they were when the style was first
        ''' created.
        ''' </summary>
        Private Sub SetOnlyCellStyleSubTotalsOnly(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                Dim fStyle As C1.Win.C1FlexGrid.CellStyle
                If Not ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                    fStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
                    fStyle.ForeColor = cStyle.ForeColor
                    fStyle.BackColor = cStyle.BackColor
                    fStyle.TextAlign = cStyle.TextAlign
                    fStyle.TextDirection = cStyle.TextDirection
                Else
                    fStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
                End If
                ' Both inner branches clear the format, so a measure with no FormatStringToUse
                ' shows unformatted values whether it is numeric or not.
                If ThisQM.FormatStringToUse <> "" Then
                    fStyle.Format = ThisQM.FormatStringToUse
                Else
                    If ThisQM.IsNumeric Then
                        fStyle.Format = ""
                    Else
                        fStyle.Format = ""
                    End If
                End If
                ThisGrid.SetCellStyle(Row, Column, fStyle)
                If (fStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = fStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' The passed cStyle only serves as the template when the named style is first created.
        ''' After that the existing style is reused as it stands and only its Format is refreshed.
        ''' </summary>
        Private Sub SetOnlyCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
                End If
                If ThisQM.FormatStringToUse <> "" Then
                    cStyle.Format = ThisQM.FormatStringToUse
                Else
                    If ThisQM.IsNumeric Then
                        cStyle.Format = ""
                    Else
                        cStyle.Format = ""
                    End If
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If (cStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' Unlike SetOnlyCellStyle, the type of the measure decides first: a non-numeric measure
        ''' always gets an empty format, even if a format string is set. A numeric measure without a
        ''' format falls back to "n".
        ''' </summary>
        Private Sub SetOnlyCellStyleSubTotals(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleStrig As String = "My_Style_")
            Try
                If Not ThisGrid.Styles(StyleStrig & ThisQM.MeasureName) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleStrig & ThisQM.MeasureName)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleStrig & ThisQM.MeasureName, cStyle)
                End If
                If ThisQM.IsNumeric Then
                    If ThisQM.FormatStringToUse <> "" Then
                        cStyle.Format = ThisQM.FormatStringToUse
                    Else
                        cStyle.Format = "n"
                    End If
                Else
                    cStyle.Format = ""
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If (cStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("Set Only Cell Style", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' The default prefix "This_My_Style_" keeps percentage styles apart from the "My_Style_"
        ''' style of the same measure, so the two formats do not overwrite each other.
        ''' </summary>
        Private Sub SetPercentageCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleString As String = "This_My_Style_")
            Try
                If Not ThisGrid.Styles(StyleString & ThisQM.MeasureName) Is Nothing Then
                    cStyle = ThisGrid.Styles(StyleString & ThisQM.MeasureName)
                Else
                    cStyle = ThisGrid.Styles.Add(StyleString & ThisQM.MeasureName, cStyle)
                End If
                If ThisQM.IsNumeric Then
                    ' "0.00%" multiplies the value by 100, so 0.1234 is shown as 12.34%.
                    ' Non-numeric measures get no format.
                    cStyle.Format = "0.00%"
                Else
                    cStyle.Format = ""
                End If
                ThisGrid.SetCellStyle(Row, Column, cStyle)
                If (cStyle.Font.Height + RowHeightConstant) > ThisGrid.Rows(Row).Height Then
                    ThisGrid.Rows(Row).Height = cStyle.Font.Height + RowHeightConstant
                End If
            Catch ex As Exception
                ErrorMessage("SetPercentageCellStyle", ex.Message, " ")
            End Try
        End Sub
        ''' <summary>
        ''' A style passed in is changed in place and returned. Otherwise the named style is
        ''' fetched, or created with default settings because no base style is given. This method
        ''' never checks IsNumeric and never touches a cell or a row height.
        ''' </summary>
        Private Function GetAndSetPercentageCellStyle(ByRef ThisGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal ThisQM As QueryMeasure, ByVal Row As Integer, ByVal Column As Integer, ByVal cStyle As C1.Win.C1FlexGrid.CellStyle, Optional ByVal StyleString As String = "My_Style_") As C1.Win.C1FlexGrid.CellStyle
            Try
                If cStyle Is Nothing Then
                    ' The default prefix "My_Style_" is the same key that ReturnCellStyle and
                    ' SetOnlyCellStyle use. The percent format therefore lands on the shared
                    ' measure style, and a later call to either of them replaces it with
                    ' FormatStringToUse.
                    If Not ThisGrid.Styles(StyleString & ThisQM.MeasureName) Is Nothing Then
                        cStyle = ThisGrid.Styles(StyleString & ThisQM.MeasureName)
                    Else
                        cStyle = ThisGrid.Styles.Add(StyleString & ThisQM.MeasureName)
                    End If
                    cStyle.Format = "0.00%"
                Else
                    cStyle.Format = "0.00%"
                End If
            Catch ex As Exception
                ErrorMessage("GetAndSetPercentageStyle", ex.Message, " ")
            End Try
            Return cStyle
        End Function
    End Class
End Namespace
