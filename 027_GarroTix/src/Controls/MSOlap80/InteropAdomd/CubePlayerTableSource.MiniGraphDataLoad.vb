Imports C1.Win.C1FlexGrid
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Data.OleDb
Imports GarroTix.Orion.Core
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.Parser
Imports GarroTix.MiniGraph
Imports GarroTix.Orion.Core.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "-- Descripcion --"


        ''' <summary>
        ''' Interfaz que aplica los estilos definidos a la grilla. Estrictamente distinto de 'FormatQueryControl', que aplica 
        ''' formatos a una grilla (rellena datos en la misma), y se llama cada vez que la grilla se forma.
        ''' Implementado especificamente para el contorl InterOp.AdomdQueryControl con un control grilla tipo FlexGrid, acorde
        ''' a la clase especializada FlexQueryTableStyle
        ''' </summary>
        ''' <remarks></remarks>
#End Region


        ''' <summary>
        ''' Mutates the renderers in place through their Configuration objects; the list itself is
        ''' not resized, so ByRef has no effect on which renderers are filled. An exception escaping
        ''' the first pass, such as a failed CInt or CDec on an extra setting, ends the whole load
        ''' in the outer Catch, leaving renderers before it filled and those after it untouched.
        ''' </summary>
        Sub MiniGraph_DataLoad(ByRef renderersToFill As System.Collections.Generic.IList(Of GarroTix.MiniGraph.IGraphRenderer)) Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.MiniGraph_DataLoad
            Try

                Dim DoWeHaveAddMGconfig As Boolean = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig")
                If DoWeHaveAddMGconfig Then
                    Me.RenderAdditionalCfg = IQueryTableStyle.GetValue(Of Dictionary(Of String, String))("AddMGconfig")
                End If

                ' Raised once before any renderer is touched, so listeners see the preparing state
                ' even when the list is empty.
                Me.OnPropertyChanged(CubePlayerBaseSource.PropertyEnum.PropertyMiniGraphCalculatingValues, My.Resources.CubePlayerLocalization.Z0029_PREPARING_MG_VALUES)

                Dim cellRange As CellRange
                Dim row As Integer
                Dim col As Integer
                Dim rowControl As Integer
                Dim colControl As Integer
                Dim sum As Double
                Dim isCustomSeries As Boolean

                Dim TempStr As String
                ' Shared between the two passes: key is a measure name, value is the largest peak
                ' any plus/minus or stacked renderer of that measure reached in the first pass.
                Dim MiniGrafValues As New System.Collections.Generic.SortedList(Of String, Double)
                Dim FixedColumnIndex As Integer = 0
                Dim MinNumericByMeasure As Double = 0.0
                Dim MaxNumericByMeasure As Double = 0.0
                Dim MinStackByMeasure As Double = 0.0
                Dim MaxStackByMeasure As Double = 0.0
                Dim ValueControl As Double = 0.0
                Dim TempMinGrafValue As Double = 0.0
                Dim LastValueControl As Double = 0.0
                Dim SonEmain_1_tiene_este_valor As Double = 0.0
                Dim ChangeSomething As Boolean = True
                Dim KeyControl As String
                Dim TempMaxGrafValue As Double
                Dim MeasureNameOfCurrentValue As Object
                Dim ProgressText As Object
                Dim TempFixedColumnIndex As Integer
                Dim qm As QueryMeasure
                Dim TempDoubleControl As Double
                Dim TempIntControl As Integer
                Dim AbsMaxGlobal As Double
                Dim AbsMinGlobal As Double
                Dim MergedCellByRowAndLabel As Boolean = False
                Dim k As Integer = 0
                ' One more than the renderer count, used only as the denominator of the progress
                ' text; with 3 renderers the text reads 1/4, 2/4 and 3/4.
                Dim rennNumber As Integer = renderersToFill.Count + 1
                Dim isCustomSum As Boolean = False
                Dim ChangedMinMaxValueDefined As Boolean = False
                Dim graph As C1FlexGrid = GridQueryControl
                Dim AbsMaxLocal As Double = 0.0
                Dim AbsMinLocal As Double = 0.0
                Dim TempMinNumericByMeasure As Double = 0.0
                Dim TempMaxNumericByMeasure As Double = 0.0
                Dim rennNumength As Integer = 0
                Dim labels(,) As String
                Dim legendLabels() As String
                Dim LegendColumn As Integer

                Dim TempAddMGcurrConfigKey As String = ""
                Dim TempMGcurrConfig As String = ""
                Dim RenderAdditionalCfgCurr As String = ""

                For Each renderer_Temp As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                    Dim TempStrY As String
                    Dim TempStrY2 As String

                    Dim TempMGcurrConfigCurrCoordinats As Integer

                    TempMGcurrConfigCurrCoordinats = renderer_Temp.Configuration.Coordinates(0).Row
                    TempStrY = TempMGcurrConfigCurrCoordinats.ToString
                    TempStrY2 = renderer_Temp.Configuration.Coordinates(0).ColName.ToString

                    TempAddMGcurrConfigKey = TempStrY & ";" & TempStrY2
                    Dim DoWeHaveAddMGconfigTempVar As Boolean = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig")
                    If DoWeHaveAddMGconfigTempVar Then
                        ' Turns the grid row into a data row by dropping the fixed header rows;
                        ' with 2 fixed rows, grid row 7 in column Sales gives the key "5;Sales".
                        TempMGcurrConfigCurrCoordinats = CInt(TempStrY) - GridQueryControl.Rows.Fixed
                        TempMGcurrConfig = TempMGcurrConfigCurrCoordinats.ToString & ";" & TempStrY2

                        ' The compensation map translates the data-row key into the key used by
                        ' RenderAdditionalCfg; a missing entry becomes "-1", so settings are
                        ' applied only if the dictionary itself holds a "-1" entry.
                        If Me.RenderAdditionalCfgCompensation.ContainsKey(TempMGcurrConfig) Then
                            TempAddMGcurrConfigKey = Me.RenderAdditionalCfgCompensation(TempMGcurrConfig)
                        Else
                            TempAddMGcurrConfigKey = "-1"
                        End If

                        If RenderAdditionalCfg.ContainsKey(TempAddMGcurrConfigKey) Then
                            RenderAdditionalCfgCurr = RenderAdditionalCfg(TempAddMGcurrConfigKey)
                            Dim TempAddMGcurrConfig As String = ""
                            Dim c_line As String = ""
                            Dim aPlit1() As String
                            ' The stored string is a list of name=value pairs separated by ";",
                            ' for example "TYPE=bar;Max_color=255".
                            aPlit1 = Split(RenderAdditionalCfgCurr, ";")

                            ' A string holding a single pair and no ";" splits into one part and
                            ' is skipped here, so at least two pairs are needed for anything to be
                            ' applied.
                            If aPlit1.Length > 1 Then
                                For Each c_line In aPlit1
                                    Dim bPlit1() As String
                                    bPlit1 = Split(c_line, "=")
                                    ' Pairs that do not split into exactly two parts, such as "a"
                                    ' or "a=b=c", are ignored.
                                    If bPlit1.Length = 2 Then
                                        ' Only the exact upper-case texts TRUE and FALSE become
                                        ' Booleans; "true" falls through and is stored as a string
                                        ' by the final Else.
                                        If bPlit1(1) = "TRUE" Or bPlit1(1) = "FALSE" Then
                                            renderer_Temp.Configuration.SetValue(bPlit1(0), CBool(bPlit1(1)))
                                        ElseIf bPlit1(0) = "singleseriecolor" Or bPlit1(0) = "Negative_color" Or bPlit1(0) = "Max_color" Or bPlit1(0) = "Min_color" Then
                                            ' Colour keys are converted with CInt, so a
                                            ' non-numeric value throws and aborts the whole method
                                            ' through the outer Catch.
                                            renderer_Temp.Configuration.SetValue(bPlit1(0), CInt(bPlit1(1)))
                                        ElseIf bPlit1(0) = "XFontSize" Or bPlit1(0) = "YfontSize" Or bPlit1(0) = "Xrotation" Or bPlit1(0) = "Yrotation" Then
                                            ' Font sizes and rotations are stored as Decimal, and
                                            ' a value that CDec cannot parse likewise aborts the
                                            ' load.
                                            renderer_Temp.Configuration.SetValue(bPlit1(0), CDec(bPlit1(1)))
                                        ElseIf bPlit1(0) = "TYPE" Then
                                            ' TYPE is stored as the raw string, the same as every
                                            ' key not named above.
                                            renderer_Temp.Configuration.SetValue(bPlit1(0), bPlit1(1))
                                        Else
                                            renderer_Temp.Configuration.SetValue(bPlit1(0), bPlit1(1))
                                        End If

                                    End If
                                Next
                            End If

                        End If
                    End If


                    ' Per-renderer accumulators are reset here because they are declared once
                    ' outside the loop and would otherwise carry values over from the previous
                    ' renderer.
                    AbsMaxLocal = 0.0
                    AbsMinLocal = 0.0
                    TempMinNumericByMeasure = 0.0
                    MinStackByMeasure = 0.0
                    ValueControl = 0.0
                    MergedCellByRowAndLabel = False
                    ' Counts every renderer reached, including the non-numeric ones skipped just
                    ' below, so the progress numbers advance for those too.
                    rennNumength += 1
                    isCustomSum = False

                    ProgressText = String.Format("!{0};{1};" & My.Resources.CubePlayerLocalization.Z0029_PREPARING_MG_VALUES & " {0}/{1}.", rennNumength, rennNumber)

                    ' The cp_graph_type string only decides whether the bar_horizontal merge rule
                    ' applies; every other value is handled by MiniGraphType.
                    TempStr = renderer_Temp.Configuration.GetValue(Of String)("cp_graph_type")
                    qm = Me.QueryTableResult.QueryMeasures.Item(renderer_Temp.Configuration.GetValue(Of String)("measure"))
                    ' Non-numeric measures get no values, limits or formats from this pass and
                    ' never enter MiniGrafValues.
                    If Not qm.IsNumeric Then
                        Continue For
                    End If

                    ' The measure name doubles as the key into MiniGrafValues and is what the
                    ' second pass matches renderers on.
                    KeyControl = qm.MeasureName

                    ' Limits start from the measure's overall range; the plus/minus and stacked
                    ' cases below reset them to zero so the totals computed later decide them.
                    MaxNumericByMeasure = qm.MeasureMaxValue
                    MinNumericByMeasure = qm.MeasureMinValue


                    If TempStr = "bar_horizontal" Then

                        ' Both halves require MergeRows, so this is true whenever rows are merged,
                        ' whatever MergeColumns holds.
                        If (renderer_Temp.Configuration.MergeColumns = False And renderer_Temp.Configuration.MergeRows = True) Or (renderer_Temp.Configuration.MergeColumns = True And renderer_Temp.Configuration.MergeRows = True) Then
                            MergedCellByRowAndLabel = True
                        End If
                    Else

                        If renderer_Temp.Configuration.MiniGraphType = MiniGraphType.SingleStackedRow Then

                            ' A single stacked row only reads one column downward when both rows
                            ' and columns are merged.
                            If (renderer_Temp.Configuration.MergeColumns = True And renderer_Temp.Configuration.MergeRows = True) Then
                                MergedCellByRowAndLabel = True
                            End If

                        ElseIf renderer_Temp.Configuration.MiniGraphType = MiniGraphType.PlusMinus Then

                            isCustomSum = True
                            MaxNumericByMeasure = 0.0
                            MinNumericByMeasure = 0.0

                        Else
                            If isCustomSum OrElse renderer_Temp.Configuration.Stacked Then

                                MaxNumericByMeasure = 0
                                MinNumericByMeasure = 0

                            End If
                        End If
                    End If

                    rowControl = renderer_Temp.Configuration.Coordinates(0).Row
                    ' The column is found by name, so the anchor stays right even if the grid's
                    ' columns are reordered; the row is taken as a grid index.
                    colControl = Me.GridQueryControl.Cols(renderer_Temp.Configuration.Coordinates(0).ColName).Index
                    ' For a cell that is not merged the range is just that cell, giving both
                    ' limits 0 and a single point.
                    cellRange = Me.GridQueryControl.GetMergedRange(rowControl, colControl)

                    row = 0
                    col = 0
                    Dim maxRowLimit As Integer
                    Dim maxColLimit As Integer

                    ' Limits are inclusive upper indices: a range covering rows 4 to 6 gives
                    ' maxRowLimit 2, meaning three rows.
                    If isCustomSum Then
                        maxRowLimit = cellRange.BottomRow - cellRange.TopRow
                        maxColLimit = cellRange.RightCol - cellRange.LeftCol
                    ElseIf MergedCellByRowAndLabel Then
                        maxRowLimit = 0
                        maxColLimit = cellRange.BottomRow - cellRange.TopRow
                    Else
                        maxRowLimit = cellRange.BottomRow - cellRange.TopRow
                        maxColLimit = cellRange.RightCol - cellRange.LeftCol
                    End If

                    ' Reading starts at the top-left of the merged range, whatever cell the anchor
                    ' pointed to inside it.
                    rowControl = cellRange.TopRow
                    colControl = cellRange.LeftCol
                    sum = 0.0

                    If isCustomSum Then
                        ' A one-by-one matrix, since this kind of graph shows a single total.
                        renderer_Temp.Configuration.ValuesY = New Double(0, 0) {}

                        col = 0
                        ChangeSomething = True

                        ' Walks every cell of the range, resetting the column at each row so that
                        ' (row, col) maps to (TopRow+row, LeftCol+col).
                        For row = 0 To maxRowLimit
                            colControl = cellRange.LeftCol
                            For col = 0 To maxColLimit
                                MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(rowControl, colControl)

                                ' Only user data of type Cell counts; member headers and other
                                ' objects in the range are skipped rather than treated as zero.
                                If TypeOf MeasureNameOfCurrentValue Is Cell Then
                                    ValueControl = Convert.ToDouble(CType(MeasureNameOfCurrentValue, Cell).Value)
                                    sum += ValueControl
                                End If
                                colControl += 1
                            Next
                            rowControl += 1
                        Next


                        ' With cells 3, -5 and 4 the sum is 2, so the maximum rises from 0 to 2;
                        ' with a negative sum it stays 0.
                        If MaxNumericByMeasure < sum Then
                            MaxNumericByMeasure = sum
                        End If

                        ' Both renderer_max and renderer_min hold the sum, which is what the
                        ' second pass folds into the shared bounds for this measure.
                        renderer_Temp.Configuration.ValuesY(0, 0) = sum
                        renderer_Temp.Configuration.SetValue("renderer_max", sum)
                        renderer_Temp.Configuration.SetValue("renderer_min", sum)

                    ElseIf MergedCellByRowAndLabel Then
                        'Se definen las filas y columnas que intervienen en la renderización del gráfico
                        renderer_Temp.Configuration.ValuesY = New Double(maxRowLimit, maxColLimit) {}
                        col = 0
                        ' Only the left column of the range is read, moving down one row at a
                        ' time, and each row fills the next point of series 0.
                        For rowControl = cellRange.TopRow To cellRange.BottomRow
                            MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(rowControl, colControl)
                            If TypeOf MeasureNameOfCurrentValue Is Cell Then

                                ' The array was just allocated, so adding into it is the same as
                                ' storing the value.
                                sum = Convert.ToDouble(CType(MeasureNameOfCurrentValue, Cell).Value)
                                renderer_Temp.Configuration.ValuesY(0, col) += sum
                            End If
                            col += 1
                        Next rowControl
                        renderer_Temp.Configuration.SetValue("renderer_max", sum)
                        renderer_Temp.Configuration.SetValue("renderer_min", sum)

                    Else

                        ' Matrix mode: one series per row of the range, one point per column, one
                        ' label per point and one legend text per series.
                        renderer_Temp.Configuration.ValuesY = New Double(maxRowLimit, maxColLimit) {}
                        labels = New String(maxRowLimit, maxColLimit) {}
                        legendLabels = New String(maxRowLimit) {}

                        isCustomSeries = False
                        ' Stacked renderers also get the column-group statistics computed after
                        ' the row loop.
                        If renderer_Temp.Configuration.Stacked Then
                            isCustomSeries = True
                        End If

                        ' The top row is saved because the column-group pass re-reads the grid
                        ' from it, and TempDoubleControl keeps the total of every Cell in the
                        ' range.
                        TempIntControl = cellRange.TopRow
                        TempFixedColumnIndex = cellRange.LeftCol
                        TempDoubleControl = 0.0
                        Dim StartofDataColumn As Integer
                        'Conocemos el rango de la celda seleccionada

                        '' el significado de row, es el row en curso analizado dentro del grafico , no el row del reporte
                        For row = 0 To maxRowLimit
                            ' El método GetUserData obtiene un objeto referenciado por identificación del objeto definido por el usuario
                            'Se usa este método para obtener las coordenadas físicos del Grid en base a su clave(NombreFila;NombreColumna)
                            colControl = cellRange.LeftCol
                            legendLabels(row) = String.Empty

                            StartofDataColumn = 0 ' StartofDataColumn indica a partir que columna de la matriz de datos , que siendo  FixedColumnCount, son ya datos y no label

                            ' With more than one fixed column, column 0 is left out of the legend;
                            ' with FixedColumnCount 3, columns 1 and 2 are read.
                            If FixedColumnCount > 1 Then
                                StartofDataColumn = 1
                            End If


                            Try
                                ' The legend for a series comes from the fixed columns at the left
                                ' of its grid row, not from inside the merged range.
                                For LegendColumn = StartofDataColumn To FixedColumnCount - 1 ''aca se usa fixedcolumncount para leer labels a la izquierda, pero no en el resto del codigo
                                    MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(rowControl, LegendColumn)
                                    If TypeOf MeasureNameOfCurrentValue Is Member Then
                                        ' Member captions are joined with " | ", for example
                                        ' "North | Retail | ".
                                        legendLabels(row) += CType(MeasureNameOfCurrentValue, Member).Caption & " | "
                                    End If
                                Next
                                ' Drops the trailing " | "; a legend with no members stays empty
                                ' rather than failing on a negative Substring length.
                                If Len(legendLabels(row)) - 3 < 0 Then
                                    legendLabels(row) = legendLabels(row).Substring(0, 0)
                                Else
                                    ' Any error while reading legend captions is swallowed by the
                                    ' empty Catch, so a bad legend never stops the values from
                                    ' loading.
                                    legendLabels(row) = legendLabels(row).Substring(0, Len(legendLabels(row)) - 3)
                                End If
                            Catch ex As Exception

                            End Try

                            ' Per-series statistics, reset for each row of the range; only row 0's
                            ' are stored below.
                            Dim SumOfColumnsRow As Double = 0.0
                            Dim TempMaxNumericHaz As Double = 0.0
                            Dim TempMinNumericHaz As Double = 0.0
                            Dim TempMaxNumericHazIndex As Integer = 0
                            Dim TempMinNumericHazIndex As Integer = 0

                            'Por cada fila ingresada se recorre el numero de columnas para obtener el valor numerico para cada punto del grafico
                            'Se setea el valor en la posicion(row,col)

                            For col = 0 To maxColLimit
                                ' Only Cell positions are written; other positions keep the array
                                ' default of 0 in ValuesY and Nothing in labels.
                                MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(rowControl, colControl)
                                If TypeOf MeasureNameOfCurrentValue Is Cell Then
                                    sum = Convert.ToDouble(CType(MeasureNameOfCurrentValue, Cell).Value)
                                    renderer_Temp.Configuration.ValuesY(row, col) = sum
                                    ''Graba el sum en el grafico, o sea , el valor de la intersaccion, el measure_value

                                    labels(row, col) = String.Empty
                                    ' TempDoubleControl accumulates across all rows, while
                                    ' SumOfColumnsRow covers this row only.
                                    TempDoubleControl += sum

                                    SumOfColumnsRow += sum

                                    ' The first column seeds both extremes; if column 0 is not a
                                    ' Cell, both start from 0 instead. Values 4, 9, 1 give max 9
                                    ' at index 1 and min 1 at index 2.
                                    If col = 0 Then
                                        TempMaxNumericHaz = sum
                                        TempMinNumericHaz = sum
                                    Else
                                        ' ElseIf means one value can update only one extreme; an
                                        ' extreme at column 0 keeps index 0.
                                        If sum > TempMaxNumericHaz Then
                                            TempMaxNumericHaz = sum
                                            TempMaxNumericHazIndex = col
                                        ElseIf sum < TempMinNumericHaz Then
                                            TempMinNumericHaz = sum
                                            TempMinNumericHazIndex = col
                                        End If
                                    End If

                                    ' Point labels are built from the fixed header rows above the
                                    ' point's grid column, skipping the row that carries the
                                    ' measure names.
                                    For fixedRowIndex As Integer = 0 To Me.GridQueryControl.Rows.Fixed - 1
                                        If fixedRowIndex = MeasuresRow Then
                                            Continue For
                                        End If
                                        MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(fixedRowIndex, colControl)
                                        If TypeOf MeasureNameOfCurrentValue Is Member Then
                                            labels(row, col) += CType(MeasureNameOfCurrentValue, Member).Caption & " | "
                                        End If
                                    Next
                                    ' Removes the trailing " | " only when some caption was added,
                                    ' so an empty label does not hit a negative length.
                                    If labels(row, col) <> "" Then
                                        labels(row, col) = labels(row, col).Substring(0, Len(labels(row, col)) - 3)
                                    End If
                                    ''Fin del agregado de los labels de columnas
                                End If
                                ' Advances across the grid whether or not the position held a
                                ' Cell, keeping col and colControl in step.
                                colControl += 1
                            Next


                            ' Statistics are published only for series 0 under keys such as
                            ' "r_s_0_max", so graphs with several rows carry no per-row statistics
                            ' for later rows.
                            If row = 0 Then
                                renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_min", TempMinNumericHaz)
                                renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_max", TempMaxNumericHaz)
                                renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_minIndex", TempMinNumericHazIndex)
                                renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_maxIndex", TempMaxNumericHazIndex)

                                renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_sum", SumOfColumnsRow)
                                ' The average is skipped for a single column; for row values 4, 9
                                ' and 1 over three columns it is 14 / 3, about 4.67.
                                If maxColLimit <> 0 Then
                                    renderer_Temp.Configuration.SetValue("r_s_" + row.ToString + "_avg", SumOfColumnsRow / (maxColLimit + 1))
                                End If
                            End If

                            rowControl += 1
                        Next 'fin de recorrer las filas seleccionadas del graf
                        renderer_Temp.Configuration.SetValue("renderer_Numeric_Max", TempDoubleControl)
                        'si el grafico es por grupo de columnas
                        If isCustomSeries Then
                            colControl = cellRange.LeftCol
                            Dim TempInt_Tupple_minGraf As Integer
                            TempInt_Tupple_minGraf = TempIntControl
                            Dim max_value_by_group_of_columns As Double = 0.0
                            Dim min_value_by_group_of_columns As Double = 0.0
                            Dim max_value_index_by_group_of_columns As Integer = 0
                            Dim min_value_index_by_group_of_columns As Integer = 0
                            Dim value_sum_by_group_of_columns As Double = 0.0

                            'Se calcula la max suma de las filas y columnas seleccionadas (max_value)
                            For col = 0 To maxColLimit
                                ' Each column restarts from the saved top row, since
                                ' TempIntControl was advanced by the previous column's walk.
                                TempIntControl = TempInt_Tupple_minGraf
                                TempMaxNumericByMeasure = 0.0
                                For row = 0 To maxRowLimit
                                    MeasureNameOfCurrentValue = Me.GridQueryControl.GetUserData(TempIntControl, colControl)
                                    If TypeOf MeasureNameOfCurrentValue Is Cell Then
                                        sum = Convert.ToDouble(CType(MeasureNameOfCurrentValue, Cell).Value)
                                        TempMaxNumericByMeasure += sum
                                    End If
                                    TempIntControl += 1
                                Next
                                ' Column totals 5, 8 and 2 give r_g_max 8 at index 1, r_g_min 2 at
                                ' index 2 and r_g_avg 5.
                                If col = 0 Then
                                    max_value_by_group_of_columns = TempMaxNumericByMeasure
                                    min_value_by_group_of_columns = TempMaxNumericByMeasure

                                Else
                                    If TempMaxNumericByMeasure > max_value_by_group_of_columns Then
                                        max_value_by_group_of_columns = TempMaxNumericByMeasure
                                        max_value_index_by_group_of_columns = col
                                    ElseIf TempMaxNumericByMeasure < min_value_by_group_of_columns Then
                                        min_value_by_group_of_columns = TempMaxNumericByMeasure
                                        min_value_index_by_group_of_columns = col
                                    End If
                                End If

                                value_sum_by_group_of_columns += TempMaxNumericByMeasure

                                colControl += 1
                            Next
                            renderer_Temp.Configuration.SetValue("r_g_max", max_value_by_group_of_columns)
                            renderer_Temp.Configuration.SetValue("r_g_max_Index", max_value_index_by_group_of_columns)
                            renderer_Temp.Configuration.SetValue("r_g_min", min_value_by_group_of_columns)
                            renderer_Temp.Configuration.SetValue("r_g_min_Index", min_value_index_by_group_of_columns)
                            ' The divisor is the column count, at least 1, so this cannot divide
                            ' by zero.
                            renderer_Temp.Configuration.SetValue("r_g_avg", value_sum_by_group_of_columns / (maxColLimit + 1))

                        End If

                        ' Labels and legends are stored whole as arrays, parallel to ValuesY and
                        ' to its rows.
                        renderer_Temp.Configuration.SetValue("labels", labels)
                        renderer_Temp.Configuration.SetValue("legend_labels", legendLabels)
                        If renderer_Temp.Configuration.Stacked Then

                            MinStackByMeasure = 0
                            ' Stack heights are taken from ValuesY, where positions without a Cell
                            ' count as 0.
                            For col = 0 To maxColLimit
                                MaxStackByMeasure = 0
                                For row = 0 To maxRowLimit
                                    sum = renderer_Temp.Configuration.ValuesY(row, col)
                                    MaxStackByMeasure += sum
                                Next

                                If MaxNumericByMeasure < MaxStackByMeasure Then
                                    MaxNumericByMeasure = MaxStackByMeasure

                                End If
                                ' The minimum starts at 0 and only drops, so it ends at the most
                                ' negative stack, or 0; stacks 5 and -3 give renderer_max 5 and
                                ' renderer_min -3.
                                If MinStackByMeasure > MaxStackByMeasure Then
                                    MinStackByMeasure = MaxStackByMeasure

                                End If
                            Next

                            renderer_Temp.Configuration.SetValue("renderer_max", MaxNumericByMeasure)

                            renderer_Temp.Configuration.SetValue("renderer_min", MinStackByMeasure)

                        Else
                            ' A filled bar has a single reference value, so renderer_min is set
                            ' equal to renderer_max in both branches below.
                            If renderer_Temp.Configuration.MiniGraphType = MiniGraphType.FilledBar Then
                                If renderer_Temp.Configuration.MergeRows AndAlso renderer_Temp.Configuration.MergeColumns Then
                                    ' With both merges the bar is measured against the measure's
                                    ' total sum; otherwise against the total of the range read
                                    ' above.
                                    MaxNumericByMeasure = qm.MeasureTotalSum
                                    renderer_Temp.Configuration.SetValue("renderer_max", MaxNumericByMeasure)
                                    renderer_Temp.Configuration.SetValue("renderer_min", MaxNumericByMeasure)
                                    ' sum at this point is the last Cell value the matrix loop
                                    ' read, not a total.
                                    renderer_Temp.Configuration.SetValue("renderer_Numeric_sum", sum)
                                Else
                                    MaxNumericByMeasure = TempDoubleControl

                                    renderer_Temp.Configuration.SetValue("renderer_max", MaxNumericByMeasure)
                                    renderer_Temp.Configuration.SetValue("renderer_min", MaxNumericByMeasure)
                                    renderer_Temp.Configuration.SetValue("renderer_Numeric_sum", sum)
                                End If

                            Else
                                ' Other graph types use the measure's overall maximum for both
                                ' keys and keep its minimum apart in renderer_min_reserve.
                                MaxNumericByMeasure = qm.MeasureMaxValue
                                renderer_Temp.Configuration.SetValue("renderer_max", MaxNumericByMeasure)
                                renderer_Temp.Configuration.SetValue("renderer_min", MaxNumericByMeasure)
                                renderer_Temp.Configuration.SetValue("renderer_min_reserve", MinNumericByMeasure)
                                renderer_Temp.Configuration.SetValue("renderer_Numeric_sum", sum)
                            End If


                        End If

                    End If


                    ' Ordinary renderers get their top now with 10% headroom, so a maximum of 200
                    ' becomes 220; plus/minus and stacked ones wait for the second pass, which
                    ' applies the largest peak of their measure to each of them.
                    If Not (isCustomSum OrElse renderer_Temp.Configuration.Stacked) Then
                        renderer_Temp.Configuration.SetValue("max_value", MaxNumericByMeasure * 1.1)
                    Else
                        ' Keeps the largest peak across renderers of the same measure, so all of
                        ' them can share one scale in the second pass.
                        If MiniGrafValues.ContainsKey(KeyControl) = False Then
                            MiniGrafValues.Add(KeyControl, MaxNumericByMeasure)
                        Else
                            If MiniGrafValues.Item(KeyControl) < MaxNumericByMeasure Then
                                MiniGrafValues.Item(KeyControl) = MaxNumericByMeasure
                            End If

                        End If
                    End If

                    ' Non-negative minimums anchor the axis at 0; a negative minimum gets 10%
                    ' extra room, so -50 becomes -55.
                    If MinNumericByMeasure >= 0 Then
                        renderer_Temp.Configuration.SetValue("min_value", 0.0)
                    Else
                        renderer_Temp.Configuration.SetValue("min_value", MinNumericByMeasure * 1.1)
                    End If


                    ' Formats and total come straight from the measure, so every renderer of a
                    ' measure formats its numbers alike.
                    renderer_Temp.Configuration.SetValue("number_format", qm.FormatStringShort)
                    renderer_Temp.Configuration.SetValue("MeasureFormat", qm.FormatStringShort)
                    renderer_Temp.Configuration.SetValue("Query_Measure_Format", qm.FormatString)
                    renderer_Temp.Configuration.SetValue("Query_Measure_Format_To_Use", qm.FormatStringToUse)
                    renderer_Temp.Configuration.SetValue("total_sum", qm.MeasureTotalSum)

                    ' Exception colours and thresholds are only written when the measure defines
                    ' them; otherwise those keys are left unset.
                    If qm.IsExceptionDefined Then
                        renderer_Temp.Configuration.SetValue("exception_defined", qm.IsExceptionDefined)

                        renderer_Temp.Configuration.SetValue("exception_min_color", qm.MinimumBackColor)
                        renderer_Temp.Configuration.SetValue("exception_min_value", qm.MinimumValue)

                        renderer_Temp.Configuration.SetValue("exception_max_color", qm.MaximumBackColor)
                        renderer_Temp.Configuration.SetValue("exception_max_value", qm.MaximumValue)

                    End If

                Next
                ' Second pass: works measure by measure, using what the first pass left in the
                ' renderers and in MiniGrafValues.
                AbsMaxGlobal = 0.0
                AbsMinGlobal = 0.0
                TempMaxGrafValue = 0.0
                TempMinGrafValue = 0.0
                TempIntControl = 0
                FixedColumnIndex = 0
                ChangedMinMaxValueDefined = False

                Try
                    For Each qm In Me.QueryTableResult.QueryMeasures
                        ' se obtiene el valor maximo y minimo de los measure-values

                        If qm.Display IsNot Nothing AndAlso qm.Display.MiniGraphType <> MiniGraphType.Custom AndAlso qm.Display.MiniGraphType <> MiniGraphType.CustomExtended AndAlso qm.IsNumeric Then

                            ' Counters and bounds restart for each measure so one measure's range
                            ' never leaks into the next.
                            TempIntControl = 0
                            ChangedMinMaxValueDefined = False
                            AbsMaxGlobal = 0.0
                            AbsMinGlobal = 0.0
                            TempMaxGrafValue = 0.0
                            TempMinGrafValue = 0.0

                            FixedColumnIndex = 0
                            Try


                                For Each renderer_Temp As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                                    ' Renderers are matched to the current measure by the measure
                                    ' name stored in their configuration.
                                    KeyControl = renderer_Temp.Configuration.GetValue(Of String)("measure")

                                    ' TempIntControl counts renderers visited; the bounds are
                                    ' written once it exceeds the renderer count, which can only
                                    ' happen on the last renderer.
                                    If qm.MeasureName <> KeyControl Then
                                        TempIntControl += 1

                                        If TempIntControl > renderersToFill.Count Then
                                            Try
                                                For Each renderer_Temp_2_rencount_1 As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                                                    If renderer_Temp_2_rencount_1.Configuration.GetValue(Of String)("measure") <> qm.MeasureName Then
                                                        Continue For
                                                    End If

                                                    ' Only renderers of the current measure receive the
                                                    ' shared bounds; the others are skipped.
                                                    renderer_Temp_2_rencount_1.Configuration.SetValue("abs_min", AbsMinGlobal)
                                                    renderer_Temp_2_rencount_1.Configuration.SetValue("abs_max", AbsMaxGlobal)

                                                    ' Bounds get 10% headroom with zero kept on the
                                                    ' axis: -20 and 100 give -22 and 110, 5 and 100 give
                                                    ' 0 and 110, -40 and -10 give -44 and 0.
                                                    If AbsMinGlobal >= 0 AndAlso AbsMaxGlobal >= 0 Then
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("min_graf_value", 0.0)
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)
                                                    ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal >= 0 Then
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)

                                                    ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal < 0 Then
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                        renderer_Temp_2_rencount_1.Configuration.SetValue("max_graf_value", 0.0)
                                                    End If

                                                Next
                                            Catch ex As Exception
                                                ' Each Catch shows its own tag in the message box,
                                                ' so the failing block can be told apart, and
                                                ' processing moves on.
                                                MessageBox.Show("rencount-0" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End Try
                                        End If

                                    Else
                                        If MiniGrafValues.ContainsKey(KeyControl) = False Then
                                            TempIntControl += 1
                                            ' Same write-out as the mismatch branch, for the case
                                            ' where the last renderer visited is one of these.
                                            If TempIntControl > renderersToFill.Count Then
                                                Try
                                                    For Each renderer_Temp_2_rencount_2 As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                                                        If renderer_Temp_2_rencount_2.Configuration.GetValue(Of String)("measure") <> qm.MeasureName Then
                                                            Continue For
                                                        End If

                                                        renderer_Temp_2_rencount_2.Configuration.SetValue("abs_min", AbsMinGlobal)
                                                        renderer_Temp_2_rencount_2.Configuration.SetValue("abs_max", AbsMaxGlobal)

                                                        If AbsMinGlobal >= 0 AndAlso AbsMaxGlobal >= 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", 0.0)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)
                                                        ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal >= 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)

                                                        ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal < 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", 0.0)
                                                        End If

                                                    Next
                                                Catch ex As Exception
                                                    MessageBox.Show("rencount-1" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                End Try
                                            End If

                                        Else
                                            Try


                                                ChangedMinMaxValueDefined = True
                                                ' Reads back the limits the first pass stored, which
                                                ' differ by graph kind: a plus/minus sum, stack
                                                ' extremes or measure extremes.
                                                TempMinGrafValue = renderer_Temp.Configuration.GetValue(Of Double)("renderer_min")
                                                TempMaxGrafValue = renderer_Temp.Configuration.GetValue(Of Double)("renderer_max")

                                                ' The first matching renderer seeds the bounds and
                                                ' adds an extra count; that extra count is what lets
                                                ' the counter pass the renderer count at the final
                                                ' renderer.
                                                If FixedColumnIndex = 0 Then
                                                    AbsMaxGlobal = TempMaxGrafValue
                                                    AbsMinGlobal = TempMinGrafValue
                                                    TempIntControl += 1
                                                End If
                                                ' Later renderers can only widen the bounds, so the
                                                ' result spans every renderer of this measure.
                                                If TempMaxGrafValue > AbsMaxGlobal Then
                                                    AbsMaxGlobal = TempMaxGrafValue
                                                End If

                                                If TempMinGrafValue < AbsMinGlobal Then
                                                    AbsMinGlobal = TempMinGrafValue
                                                End If

                                                FixedColumnIndex += 1
                                                ' Every renderer of the measure takes the largest
                                                ' recorded peak as its top, with 10% headroom, while
                                                ' its minimum comes from its own renderer_min; a
                                                ' peak of 40 and renderer_min -10 give max_value 44
                                                ' and min_value -11.
                                                MaxNumericByMeasure = MiniGrafValues.Item(renderer_Temp.Configuration.GetValue(Of String)("measure"))
                                                MinNumericByMeasure = TempMinGrafValue
                                                renderer_Temp.Configuration.SetValue("max_value", MaxNumericByMeasure * 1.1)

                                                If MinNumericByMeasure >= 0 AndAlso MaxNumericByMeasure >= 0 Then
                                                    renderer_Temp.Configuration.SetValue("min_value", 0.0)
                                                ElseIf MinNumericByMeasure < 0 AndAlso MaxNumericByMeasure >= 0 Then
                                                    renderer_Temp.Configuration.SetValue("min_value", MinNumericByMeasure * 1.1)
                                                ElseIf MinNumericByMeasure < 0 AndAlso MaxNumericByMeasure < 0 Then
                                                    renderer_Temp.Configuration.SetValue("min_value", MinNumericByMeasure * 1.1)
                                                    ' When both are negative the top is pinned to 0,
                                                    ' overriding the max_value set just above.
                                                    renderer_Temp.Configuration.SetValue("max_value", 0.0)
                                                End If

                                                ' A failure inside this block shows a message and
                                                ' skips the increment, which can keep the counter
                                                ' from passing the renderer count.
                                                TempIntControl += 1

                                            Catch ex As Exception
                                                MessageBox.Show("rencount-contains" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                            End Try

                                            ' Reached after the last renderer when the counts add
                                            ' up, and writes the same shared bounds as the other
                                            ' branches.
                                            If TempIntControl > renderersToFill.Count Then
                                                Try
                                                    For Each renderer_Temp_2_rencount_2 As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                                                        If renderer_Temp_2_rencount_2.Configuration.GetValue(Of String)("measure") <> qm.MeasureName Then
                                                            Continue For
                                                        End If

                                                        renderer_Temp_2_rencount_2.Configuration.SetValue("abs_min", AbsMinGlobal)
                                                        renderer_Temp_2_rencount_2.Configuration.SetValue("abs_max", AbsMaxGlobal)
                                                        If AbsMinGlobal >= 0 AndAlso AbsMaxGlobal >= 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", 0.0)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)
                                                        ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal >= 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)

                                                        ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal < 0 Then
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                            renderer_Temp_2_rencount_2.Configuration.SetValue("max_graf_value", 0.0)
                                                        End If

                                                    Next
                                                Catch ex As Exception
                                                    MessageBox.Show("rencount-2" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                                End Try
                                            End If
                                        End If

                                    End If
                                Next


                                ' No renderer of this measure had a recorded peak, so its overall
                                ' minimum and maximum become the shared bounds.
                                If Not ChangedMinMaxValueDefined Then
                                    'si no hay reportes cargados do-while cambiamos el formato del grafico min global y max global
                                    'renderer entonces continua para los demas graficos tomando como exception el measurevalue que se averiguo
                                    AbsMinGlobal = qm.MeasureMinValue
                                    AbsMaxGlobal = qm.MeasureMaxValue

                                    Try
                                        ' Same zero-anchored 10% rule as the other branches,
                                        ' applied to every renderer of the measure.
                                        For Each renderer_Temp_2_renderminmax As GarroTix.MiniGraph.IGraphRenderer In renderersToFill
                                            If renderer_Temp_2_renderminmax.Configuration.GetValue(Of String)("measure") <> qm.MeasureName Then
                                                Continue For
                                            End If
                                            renderer_Temp_2_renderminmax.Configuration.SetValue("abs_min", AbsMinGlobal)
                                            renderer_Temp_2_renderminmax.Configuration.SetValue("abs_max", AbsMaxGlobal)

                                            If AbsMinGlobal >= 0 AndAlso AbsMaxGlobal >= 0 Then
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("min_graf_value", 0.0)
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)
                                            ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal >= 0 Then
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("max_graf_value", AbsMaxGlobal * 1.1)

                                            ElseIf AbsMinGlobal < 0 AndAlso AbsMaxGlobal < 0 Then
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("min_graf_value", AbsMinGlobal * 1.1)
                                                renderer_Temp_2_renderminmax.Configuration.SetValue("max_graf_value", 0.0)
                                            End If

                                        Next
                                    Catch ex As Exception
                                        ' A failure here is shown and the loop moves on to the
                                        ' next measure.
                                        MessageBox.Show("renderminmax" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                    End Try
                                End If

                            Catch ex As Exception
                                ' Stops the current measure only; the outer loop continues with
                                ' the next measure.
                                MessageBox.Show("MiniGraph_DataLoad" & vbCrLf & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                            End Try
                        End If
                    Next
                Catch ex As Exception
                    ' Ends the second pass for all remaining measures; the values already written
                    ' stay on the renderers.
                    MessageBox.Show("renderers to fill qm" & vbCrLf & ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try


        End Sub


    End Class
End Namespace
