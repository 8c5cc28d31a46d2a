' Copies a saved table and graph style into the live query result and into this player source.
' Each setting is read by its key string from IQueryTableStyle through GetValue and assigned to
' QueryTableResult, and a few also to fields of this class. Flags are read before the data they
' guard, so several collections, the Excel replacement fields, the 3D splitter position and the
' per-operation restrictions are loaded only when their flag is set. When a flag is off, fixed
' values take over instead, such as line thickness 2, point size 5, zoom 1.0 and every table
' operation allowed. SetTableOperations runs midway, after the table operation list has been
' copied. Any exception stops the remaining reads and shows an error box.
Option Explicit On 
Option Strict On

Imports GarroTix.Connectors.Common.Base
Imports GarroTix.Connectors.Common

Imports GarroTix.Connectors
Imports GarroTix.Connectors.MSOlap80.SSAS
Imports GarroTix.Connectors.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.InteropAdomd.Parser

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        ''' <summary>
        ''' IQueryTableStyle and QueryTableResult must both be set before this runs, because nearly
        ''' every step dereferences them. QueryTableResult.QueryMeasures and CPRowQueryHierarchies
        ''' are also read, so the query's measures and row hierarchies must already be built for the
        ''' format and column-order steps.
        ''' </summary>
        Private Sub SetTableExtendedTableProperties_Initialize()
            ' One handler covers the whole routine. A failure at any read keeps the settings
            ' already assigned and skips all later ones, down to the restriction flags at the end.
            Try

                ' Row and column color settings are loaded only while the mini graph is not
                ' active. Otherwise QueryTableResult keeps the color values it already holds.
                If Not MiniGraph.Active Then
                    ' 20090312 try to save colors in QTR then go to table
                    QueryTableResult.DoIHaveRowColors = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")
                    ' Stored key names do not always match the property names; for example,
                    ' HunameColors feeds RowColorsHierarchySet. These strings are the lookup keys,
                    ' so renaming one stops values saved under the old key from being read.
                    QueryTableResult.RowColorsHierarchySet = IQueryTableStyle.GetValue(Of String)("HunameColors")
                    QueryTableResult.RowColorsMembersSet = IQueryTableStyle.GetValue(Of String)("RowColors")
                    QueryTableResult.DoIHaveColumnColors = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")
                    QueryTableResult.ColumnColorsHierarchy = IQueryTableStyle.GetValue(Of String)("HunameColumnColors")
                    QueryTableResult.ColumnColorsMembers = IQueryTableStyle.GetValue(Of String)("ColumnColors")
                End If
                ' The group name is read whatever the flag says. The hierarchy and the group
                ' dictionary below are refreshed only when DoIHaveUserGroups is True, and
                ' otherwise keep their earlier values.
                QueryTableResult.DoIHaveUserGroups = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveUserGroups")
                QueryTableResult.UserGroupsName = IQueryTableStyle.GetValue(Of String)("UserGroupsName")
                If QueryTableResult.DoIHaveUserGroups Then
                    QueryTableResult.UserGroupsHierarchy = IQueryTableStyle.GetValue(Of String)("UserGroupsHierarchy")
                    If QueryTableResult.UserGroupsCollection Is Nothing Then
                        QueryTableResult.UserGroupsCollection = New Collections.Generic.Dictionary(Of String, String)
                    End If
                    QueryTableResult.UserGroupsCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("UserGroupsCollection")
                End If
                ' A saved column order is taken only when its flag is True. With the flag off,
                ' ColumnCollection is left as it was.
                QueryTableResult.DoIhaveNewColumnsOrder = IQueryTableStyle.GetValue(Of Boolean)("DoIhaveNewColumnsOrder")
                If QueryTableResult.DoIhaveNewColumnsOrder = True Then

                    If QueryTableResult.ColumnCollection Is Nothing Then
                        QueryTableResult.ColumnCollection = New Collections.Generic.Dictionary(Of String, String)
                    End If

                    QueryTableResult.ColumnCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("ColumnCollection")

                    ' ===================  OVO JE SAMO PROVERA
                    If QueryTableResult.CPRowQueryHierarchies.Count < QueryTableResult.ColumnCollection.Count Then
                        ' When the saved order has more entries than the query has row
                        ' hierarchies, it is discarded. For example, 4 entries against 3
                        ' hierarchies empties the dictionary and turns the flag off, and both
                        ' values are written back through SetValue so the stored style agrees.
                        ' Equal or fewer entries, such as 3 against 3, keep the order.
                        QueryTableResult.ColumnCollection.Clear()
                        QueryTableResult.DoIhaveNewColumnsOrder = False
                        IQueryTableStyle.SetValue("DoIhaveNewColumnsOrder", False)
                        IQueryTableStyle.SetValue("ColumnCollection", QueryTableResult.ColumnCollection)
                    End If
                    ' ==================================================================================

                End If
                '---------------------------------------------------------------------------------------------------
                'Ovo mora biti INIT
                If QueryTableResult.ColumnWidthCollection Is Nothing Then
                    QueryTableResult.ColumnWidthCollection = New Collections.Generic.Dictionary(Of Integer, Integer)
                End If

                ' Column widths are keyed by integer. The hierarchy widths read further down are
                ' keyed by string.
                QueryTableResult.ColumnWidthCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of Integer, Integer))("ColumnWidthCollection")
                '---------------------------------------------------------------------------------------------------
                If QueryTableResult.RowHeightCollection Is Nothing Then
                    QueryTableResult.RowHeightCollection = New Collections.Generic.Dictionary(Of Integer, Integer)
                End If

                ' Row heights are read from the key HeaderRowHightCollection, whose name differs
                ' from the property that receives them.
                QueryTableResult.RowHeightCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of Integer, Integer))("HeaderRowHightCollection")

                If QueryTableResult.HierarchyChangedCaptions Is Nothing Then
                    QueryTableResult.HierarchyChangedCaptions = New Collections.Generic.Dictionary(Of String, String)
                End If

                ' The caption overrides are read here, but the switch that goes with them,
                ' DoIHierarchyChangedCaption, is read separately on the next step.
                QueryTableResult.HierarchyChangedCaptions = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("HierarchyChangedCaption")

                ' 20090312
                QueryTableResult.DoIHierarchyChangedCaption = IQueryTableStyle.GetValue(Of Boolean)("DoIHierarchyChangedCaption")
                ' 20090316
                QueryTableResult.DoIHaveSwapedAxes = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveSwapedAxes")


                QueryTableResult.DoIHaveRowNumbers = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowNumbers")
                QueryTableResult.RowNumbersType = IQueryTableStyle.GetValue(Of String)("RowNumbersType")

                ' Only the two hidden-list flags are read here. The hidden column and row
                ' dictionaries below are loaded whatever these flags say.
                QueryTableResult.DoWeHaveHidenColsList = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveHidenColsList")
                QueryTableResult.DoWeHaveHidenRowsList = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveHidenRowsList")


                If QueryTableResult.HidenColsList Is Nothing Then
                    QueryTableResult.HidenColsList = New Collections.Generic.Dictionary(Of String, String)
                End If


                QueryTableResult.HidenColsList = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("HidenColsList")

                If QueryTableResult.HidenRowsList Is Nothing Then
                    QueryTableResult.HidenRowsList = New Collections.Generic.Dictionary(Of String, String)
                End If

                QueryTableResult.HidenRowsList = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("HidenRowsList")

                ' ---------------- MiniGraph list -----------------------
                QueryTableResult.MG_ManualRowsColumnToMergeCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, Integer))("MG_ManualRowsColumnToMergeCollection")
                '--------------------------------------------------------
                If QueryTableResult.ColumnHierarchyWidthCollection Is Nothing Then
                    QueryTableResult.ColumnHierarchyWidthCollection = New Collections.Generic.Dictionary(Of String, Integer)
                End If
                QueryTableResult.ColumnHierarchyWidthCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, Integer))("ColumnHierarchyWidthCollection")
                ' This compensation dictionary is a member of this class, not of QueryTableResult.
                If Me.RenderAdditionalCfgCompensation Is Nothing Then
                    RenderAdditionalCfgCompensation = New Collections.Generic.Dictionary(Of String, String)
                End If
                RenderAdditionalCfgCompensation = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("RenderAdditionalCfgCompensation")

                ' The inserted column and row counts are read unconditionally, next to their
                ' flags. The lists and cell content and formats follow, also without checking the
                ' flags.
                QueryTableResult.DoIHaveInsertedCols = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedCols")
                QueryTableResult.InsertedColsNumber = IQueryTableStyle.GetValue(Of Integer)("InsertedColsNumber")

                QueryTableResult.DoIHaveInsertedRows = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveInsertedRows")
                QueryTableResult.InsertedRowsNumber = IQueryTableStyle.GetValue(Of Integer)("InsertedRowsNumber")

                If QueryTableResult.InsertedColsList Is Nothing Then
                    QueryTableResult.InsertedColsList = New Collections.Generic.Dictionary(Of String, String)
                End If
                QueryTableResult.InsertedColsList = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("InsertedColsList")

                If QueryTableResult.InsertedRowsList Is Nothing Then
                    QueryTableResult.InsertedRowsList = New Collections.Generic.Dictionary(Of String, String)
                End If
                QueryTableResult.InsertedRowsList = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("InsertedRowsList")

                If QueryTableResult.InsertedCellsContent Is Nothing Then
                    QueryTableResult.InsertedCellsContent = New Collections.Generic.Dictionary(Of String, String)
                End If
                QueryTableResult.InsertedCellsContent = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("InsertedCellsContent")


                If QueryTableResult.InsertedCellsFormat Is Nothing Then
                    QueryTableResult.InsertedCellsFormat = New Collections.Generic.Dictionary(Of String, String)
                End If
                QueryTableResult.InsertedCellsFormat = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("InsertedCellsFormat")

                If QueryTableResult.CellsFormat Is Nothing Then
                    QueryTableResult.CellsFormat = New Collections.Generic.Dictionary(Of String, String)
                End If

                QueryTableResult.CellsFormat = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("CellsFormat")

                ' Pivot mode is set on both QueryTableResult and this source. If the stored flag
                ' is False, neither is reset, so an earlier True survives. The column and row
                ' trees are replaced only when the store returns a non-Nothing value.
                If (IQueryTableStyle.GetValue(Of Boolean)("IsPivotTable") = True) Then

                    QueryTableResult.IsPivotTable = True
                    Me.IsPivotTable = True

                    If Not (IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns") Is Nothing) Then
                        QueryTableResult.PivotHcolumns = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns")
                    End If

                    If Not (IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows") Is Nothing) Then
                        QueryTableResult.PivotHrows = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows")
                    End If


                End If

                ' Mixed tables read the same PivotHcolumns and PivotHrows keys as pivot tables.
                ' When both flags are True, the trees are read and assigned a second time here.
                If (IQueryTableStyle.GetValue(Of Boolean)("IsMixedTable") = True) Then

                    QueryTableResult.IsMixedTable = True
                    Me.IsMixedTable = True


                    If Not (IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns") Is Nothing) Then
                        QueryTableResult.PivotHcolumns = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHcolumns")
                    End If

                    If Not (IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows") Is Nothing) Then
                        QueryTableResult.PivotHrows = IQueryTableStyle.GetValue(Of Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String))))("PivotHrows")
                    End If


                End If


                ' Picture styles come in two sets of three values each: a flag, a Bitmap and an
                ' image name. The first set is for the table and the second, read next, is for the
                ' graph.
                QueryTableResult.IsItStilSaSlikom_Tablica = IQueryTableStyle.GetValue(Of Boolean)("IsItStilSaSlikom_Tablica")
                QueryTableResult.StilSaSlikom_Slika_Tablica = IQueryTableStyle.GetValue(Of Bitmap)("StilSaSlikom_Slika_Tablica")
                QueryTableResult.StilSaSlikom_NazivSlike_Tablica = IQueryTableStyle.GetValue(Of String)("StilSaSlikom_NazivSlike_Tablica")


                QueryTableResult.IsItStilSaSlikom_Graf = IQueryTableStyle.GetValue(Of Boolean)("IsItStilSaSlikom_Graf")
                QueryTableResult.StilSaSlikom_Slika_Graf = IQueryTableStyle.GetValue(Of Bitmap)("StilSaSlikom_Slika_Graf")
                QueryTableResult.StilSaSlikom_NazivSlike_Graf = IQueryTableStyle.GetValue(Of String)("StilSaSlikom_NazivSlike_Graf")
                QueryTableResult.DoIHaveColNumbers = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColNumbers")
                QueryTableResult.ColNumbersType = IQueryTableStyle.GetValue(Of String)("ColNumbersType")


                ' The stored key is spelled DoWeHaveRowhight. The fixed row height is read on the
                ' next step whatever this flag says.
                QueryTableResult.DoWeHaveRowheight = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveRowhight")

                QueryTableResult.RowHeight = IQueryTableStyle.GetValue(Of Integer)("RowHeight")
                ' The collapse and expand setting is copied to both QueryTableResult and this
                ' source, so the two agree after loading.
                QueryTableResult.ColapsExpandExtraColumns = IQueryTableStyle.GetValue(Of Boolean)("ColapsExpandExtraColumns")
                Me.ColapsExpandExtraColumns = IQueryTableStyle.GetValue(Of Boolean)("ColapsExpandExtraColumns")

                ' Wrap settings are held as strings under the keys colum_wrap_ and row_wrap_.
                QueryTableResult.ColumnWrap = IQueryTableStyle.GetValue(Of String)("colum_wrap_")
                QueryTableResult.RowWrap = IQueryTableStyle.GetValue(Of String)("row_wrap_")

                QueryTableResult.DoWeHaveHierarchyStyleCollection = IQueryTableStyle.GetValue(Of Boolean)("DoWehaveHierarchyStyleCollection")
                ' The hierarchy style dictionary is read only when its flag is True. Otherwise the
                ' previous dictionary stays.
                If QueryTableResult.DoWeHaveHierarchyStyleCollection = True Then
                    QueryTableResult.HierarchyStyleCollection = IQueryTableStyle.GetValue(Of Collections.Generic.Dictionary(Of String, String))("HierarchyStyleCollection")
                End If
                Me.QueryTableResult.FilterDefinitoin = IQueryTableStyle.GetValue(Of String)("TableFilterDefinition")
                Me.TableOperationsBaseMDX = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
                Me.QueryTableResult.TableOperationsList = IQueryTableStyle.GetValue(Of List(Of String))("TableOperationsList")
                ' This source takes its operation list from QueryTableResult after the store has
                ' filled it. Both therefore carry the stored list before SetTableOperations is
                ' called.
                Me.TableOperationsList = Me.QueryTableResult.TableOperationsList

                ' This call comes after the filter definition, base MDX and operation lists are
                ' assigned. Moving it above them would run it before they hold their stored
                ' values.
                SetTableOperations()

                Try
                    ' This one read has its own handler. If it fails, the flag keeps its earlier
                    ' value and the routine carries on, instead of falling to the outer error box.
                    QueryTableResult.DoWehaveExcelSheetHasToreplaceSaveData = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveExcelSheetHasToreplaceSaveData")
                Catch ex As Exception

                End Try

                ' The sheet name, load path and file name for Excel replacement are read only when
                ' the replacement flag is True.
                If QueryTableResult.DoWehaveExcelSheetHasToreplaceSaveData Then

                    QueryTableResult.ExcelSheetNameToReplace = IQueryTableStyle.GetValue(Of String)("ExcelSheetNameToReplace")
                    QueryTableResult.ExcelFilePathToLoad = IQueryTableStyle.GetValue(Of String)("ExcelFilePathToLoad")
                    QueryTableResult.ExcelFileNameToReplace = IQueryTableStyle.GetValue(Of String)("ExcelFileNameToReplace")

                End If
                '------------ Graf style from Table
                If Not IQueryTableStyle.GetValue(Of Dictionary(Of Integer, String))("GraphExcludedSeriesList") Is Nothing Then
                    ' The excluded series list is replaced only by a non-Nothing stored value. The
                    ' color schema on the next step is assigned whatever GetValue returns.
                    QueryTableResult.GraphExcludedSeriesList = IQueryTableStyle.GetValue(Of Dictionary(Of Integer, String))("GraphExcludedSeriesList")
                End If
                QueryTableResult.GraphColorSchema = IQueryTableStyle.GetValue(Of Dictionary(Of Integer, Drawing.Color))("GraphColorSchema")


                QueryTableResult.GraphColorSchemaName = IQueryTableStyle.GetValue(Of String)("GraphColorSchemaName")

                QueryTableResult.GraphColorSchemaUserDefined = IQueryTableStyle.GetValue(Of Boolean)("GraphColorSchemaUserDefined")

                QueryTableResult.ScatterGraph = IQueryTableStyle.GetValue(Of Boolean)("ScatterGraph")
                QueryTableResult.DoIHaveMergedRowsMode = IQueryTableStyle.GetValue(Of Boolean)("DoIHaveMergedRowsMode")

                QueryTableResult.DoWeHave_Reference_Line_Graph_Low = IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Low")
                QueryTableResult.Reference_Line_Graph_Value_Low = IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Low")

                QueryTableResult.DoWeHave_Reference_Line_Graph_Mid = IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_Mid")
                QueryTableResult.Reference_Line_Graph_Value_Mid_Low = IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_Low")
                QueryTableResult.Reference_Line_Graph_Value_Mid_High = IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_Mid_High")

                QueryTableResult.DoWeHave_Reference_Line_Graph_High = IQueryTableStyle.GetValue(Of Boolean)("DoWeHave_Reference_Line_Graph_High")
                QueryTableResult.Reference_Line_Graph_Value_High = IQueryTableStyle.GetValue(Of Double)("Reference_Line_Graph_Value_High")

                QueryTableResult.Pareto = IQueryTableStyle.GetValue(Of Boolean)("DoWeHavePareto")
                QueryTableResult.MeasureAsLabel = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMeasureAsLabel")

                QueryTableResult.DoWeHaveMeasureAsLabelFormat = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveMeasureAsLabelFormat")
                QueryTableResult.MeasureAsLabelFormat = IQueryTableStyle.GetValue(Of String)("MeasureAsLabelFormat")

                QueryTableResult.StDev = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveStDev")
                QueryTableResult.WatterFalls = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveWatterFalls")
                ' The splitter position, read as a percent, is loaded only when the stored flag is
                ' True. With the flag False, only the flag is cleared and Graph3DSplitterPosition
                ' keeps its previous value.
                If IQueryTableStyle.GetValue(Of Boolean)("DoWeHave3DsplitterPosition") Then
                    QueryTableResult.DoWeHave3DsplitterPosition = True
                    QueryTableResult.Graph3DSplitterPosition = IQueryTableStyle.GetValue(Of Integer)("Splitter3DPositionPercent")
                Else
                    QueryTableResult.DoWeHave3DsplitterPosition = False
                End If
                QueryTableResult.Graph3D = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveGraph3D")

                QueryTableResult.doWeHaveLabelsAngle = IQueryTableStyle.GetValue(Of Boolean)("doWeHaveGraphLabelRotation")
                QueryTableResult.Labels_angle = IQueryTableStyle.GetValue(Of Integer)("Graph_label_rotation")

                QueryTableResult.doWeHaveLineThickness = IQueryTableStyle.GetValue(Of Boolean)("doWeHaveLineThickness")
                ' When no thickness is stored under the flag, the line thickness falls back to 2.
                ' Otherwise the stored integer is used as given.
                If Not QueryTableResult.doWeHaveLineThickness Then
                    QueryTableResult.LineThickness = 2
                Else
                    QueryTableResult.LineThickness = IQueryTableStyle.GetValue(Of Integer)("Graph_line_thickness")
                End If

                QueryTableResult.doWeHavePointSize = IQueryTableStyle.GetValue(Of Boolean)("doWeHavePointSize")
                ' Point size works the same way, with a fixed value of 5 when the flag is False.
                If Not QueryTableResult.doWeHavePointSize Then
                    QueryTableResult.PointSize = 5
                Else
                    QueryTableResult.PointSize = IQueryTableStyle.GetValue(Of Integer)("Graph_point_size")
                End If

                QueryTableResult.bDoWeHaveBars = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveBars")

                QueryTableResult.IsItReplaceNULLwithZeros = IQueryTableStyle.GetValue(Of Boolean)("IsItReplaceNULLwithZeros")

                ' Zoom starts at 1.0 on both objects before the stored values are checked, so a
                ' style without a zoom still renders at its normal size.
                QueryTableResult.ZoomActual = 1.0F
                QueryTableResult.ZoomPrevious = 1.0F
                Me.ZoomActual = 1.0F
                Me.ZoomPrevious = 1.0F

                ' Only a stored ZoomActual above zero replaces the defaults. For example, 0 leaves
                ' both values at 1.0, while 1.5 sets ZoomActual to 1.5. ZoomPrevious is then
                ' copied from the store without a check of its own.
                If (IQueryTableStyle.GetValue(Of Single)("ZoomActual") > 0) Then

                    QueryTableResult.ZoomActual = IQueryTableStyle.GetValue(Of Single)("ZoomActual")
                    QueryTableResult.ZoomPrevious = IQueryTableStyle.GetValue(Of Single)("ZoomPrevious")

                    Me.ZoomActual = IQueryTableStyle.GetValue(Of Single)("ZoomActual")
                    Me.ZoomPrevious = IQueryTableStyle.GetValue(Of Single)("ZoomPrevious")

                End If

                ' Merging is stored as text, and only the exact string FALSE turns it off. Any
                ' other stored value, including Nothing, enables row merging; column merging below
                ' follows the same rule.
                If IQueryTableStyle.GetValue(Of String)("MergeRows") = "FALSE" Then
                    QueryTableResult.bMergeRows = False
                Else
                    QueryTableResult.bMergeRows = True
                End If

                If IQueryTableStyle.GetValue(Of String)("MergeColumns") = "FALSE" Then
                    QueryTableResult.bMergeColumns = False
                Else
                    QueryTableResult.bMergeColumns = True
                End If

                QueryTableResult.DoWeHaveY_StartFor_Graph = IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveY_StartFor_Graph")
                QueryTableResult.Y_Start_For_Graph = IQueryTableStyle.GetValue(Of Double)("Y_Start_For_Graph")
                QueryTableResult.DoNotSortMeasuresMiniGraph = IQueryTableStyle.GetValue(Of Boolean)("bDoNotSortMeasuresMiniGraph")
                QueryTableResult.MeasurePairSeparatePoints = IQueryTableStyle.GetValue(Of Boolean)("MeasurePairSeparatePoints")


                ' The additional mini graph configuration is read only when its flag is True.
                ' Otherwise RenderAdditionalCfg keeps its previous value.
                If IQueryTableStyle.GetValue(Of Boolean)("DoWeHaveAddMGconfig") Then
                    Me.RenderAdditionalCfg = IQueryTableStyle.GetValue(Of System.Collections.Generic.Dictionary(Of String, String))("AddMGconfig")
                End If


                ' Measure formats are stored under keys built from the measure name. For a measure
                ' named Sales, the switch key is DoWeHaveMeasureFormat_Sales and the format key is
                ' MeasureFormat_Sales.
                For Each measure As QueryMeasure In QueryTableResult.QueryMeasures

                    ' An empty switch or the text NO turns the user format off. Any other value
                    ' loads the stored format string and turns it on. Both operands of Or are
                    ' evaluated, so the switch is read twice.
                    If String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("DoWeHaveMeasureFormat_" & measure.MeasureName)) Or _
                        IQueryTableStyle.GetValue(Of String)("DoWeHaveMeasureFormat_" & measure.MeasureName) = "NO" Then
                        measure.UseFormatStringUser = False
                    Else
                        measure.FormatStringUser = IQueryTableStyle.GetValue(Of String)("MeasureFormat_" & measure.MeasureName)
                        measure.UseFormatStringUser = True
                    End If

                Next


                ' The restriction switch is a string, and only the value 1 enables restrictions.
                ' For example, 1 gives 1, while 0, an empty value or True all give 0.
                Dim restrictions As Integer = If(String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("sDoWeHaveRestrictions")) OrElse IQueryTableStyle.GetValue(Of String)("sDoWeHaveRestrictions") <> "1", 0, 1)

                If restrictions <> 0 Then

                    ' With restrictions on, each table operation's permission comes from its own
                    ' stored Boolean, under a key without the _QTR suffix.
                    QueryTableResult.bDoWeHaveRestrictions_QTR = True
                    QueryTableResult.bAddDimension_QTR = IQueryTableStyle.GetValue(Of Boolean)("bAddDimension")
                    QueryTableResult.bRemoveDimension_QTR = IQueryTableStyle.GetValue(Of Boolean)("bRemoveDimension")
                    QueryTableResult.bRemove_QTR = IQueryTableStyle.GetValue(Of Boolean)("bRemove")
                    QueryTableResult.bIsolate_QTR = IQueryTableStyle.GetValue(Of Boolean)("bIsolate")
                    QueryTableResult.bDrillDown_QTR = IQueryTableStyle.GetValue(Of Boolean)("bDrillDown")
                    QueryTableResult.bDrillUp_QTR = IQueryTableStyle.GetValue(Of Boolean)("bDrillUp")
                    QueryTableResult.bPushToFilter_QTR = IQueryTableStyle.GetValue(Of Boolean)("bPushToFilter")
                    QueryTableResult.bMoveToAxis_QTR = IQueryTableStyle.GetValue(Of Boolean)("bMoveToAxis")
                    QueryTableResult.bPushAndReplace_QTR = IQueryTableStyle.GetValue(Of Boolean)("bPushAndReplace")
                    QueryTableResult.bReplaceDimension_QTR = IQueryTableStyle.GetValue(Of Boolean)("bReplaceDimension")
                    QueryTableResult.bFilter_QTR = IQueryTableStyle.GetValue(Of Boolean)("bFilter")
                    QueryTableResult.bDrillThrough_QTR = IQueryTableStyle.GetValue(Of Boolean)("bDrillThrough")
                    QueryTableResult.bOrganizeMembers_QTR = IQueryTableStyle.GetValue(Of Boolean)("bOrganizeMembers")
                    QueryTableResult.bCreateMeasure_QTR = IQueryTableStyle.GetValue(Of Boolean)("bCreateMeasure")
                    QueryTableResult.bAddRemoveMembers_QTR = IQueryTableStyle.GetValue(Of Boolean)("bAddRemoveMembers")
                    QueryTableResult.bAddFunction_QTR = IQueryTableStyle.GetValue(Of Boolean)("bAddFunction")
                    QueryTableResult.bShowMe_QTR = IQueryTableStyle.GetValue(Of Boolean)("bShowMe")
                    QueryTableResult.bHowMany_QTR = IQueryTableStyle.GetValue(Of Boolean)("bHowMany")

                Else
                    ' With restrictions off, every operation is allowed, whatever per-operation
                    ' values the style holds.
                    QueryTableResult.bDoWeHaveRestrictions_QTR = False
                    QueryTableResult.bAddDimension_QTR = True
                    QueryTableResult.bRemoveDimension_QTR = True
                    QueryTableResult.bRemove_QTR = True
                    QueryTableResult.bIsolate_QTR = True
                    QueryTableResult.bDrillDown_QTR = True
                    QueryTableResult.bDrillUp_QTR = True
                    QueryTableResult.bPushToFilter_QTR = True
                    QueryTableResult.bMoveToAxis_QTR = True
                    QueryTableResult.bPushAndReplace_QTR = True
                    QueryTableResult.bReplaceDimension_QTR = True
                    QueryTableResult.bFilter_QTR = True
                    QueryTableResult.bDrillThrough_QTR = True
                    QueryTableResult.bOrganizeMembers_QTR = True
                    QueryTableResult.bCreateMeasure_QTR = True
                    QueryTableResult.bAddRemoveMembers_QTR = True
                    QueryTableResult.bAddFunction_QTR = True
                    QueryTableResult.bShowMe_QTR = True
                    QueryTableResult.bHowMany_QTR = True

                End If

            Catch ex As Exception
                ' The box shows only the routine name as its text. The exception details are not
                ' displayed, and the caller gets no sign of the failure.
                System.Windows.Forms.MessageBox.Show("SetTableExtendedTableProperties_Initialize", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)

            End Try
        End Sub

    End Class
End Namespace
