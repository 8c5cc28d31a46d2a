' Holds helpers used by the query designer list view. Three string functions turn bracketed unique
' names into plain captions. One function fills a Measure with loaded values, and another looks up
' a measure in a measure group by unique name. ReconstructErrorMessage shows an error box.
' ResetLocalization reapplies the current resource strings to menus, tool buttons and the caption:
' it first builds the composite tooltip texts into fields, then assigns them to whichever tool
' buttons exist.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Controls.MSOlap80.FilterDesigner
Imports GarroTix.MSOlap80.CollectionsBase
Imports GarroTix.WinForms.Controls
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits GarroTix.Controls.MSOlap80.AdomdControlBase.BaseToolBarListView

    ''' <summary>
    ''' Drops the first and last character and removes every "].[" joint, so "[A].[B]" gives
    ''' Substring "A].[B" and then "AB". For input shorter than two characters, Substring throws and
    ''' the input comes back unchanged. "[]" gives an empty result. For Nothing, reading Length
    ''' throws and Nothing is returned.
    ''' </summary>
    Private Function skiniZagrade(ByVal un As String) As String
        Dim rez As String = un
        Try
            ' Length - 2 keeps everything between the outer brackets: start index 1 skips the
            ' first character, and the count stops one before the last.
            rez = un.Substring(1, un.Length - 2)
            rez = Replace(rez, "].[", "")
        Catch ex As Exception
            rez = un
        End Try
        Return rez
    End Function
    ''' <summary>
    ''' Removes the measures hierarchy prefix together with the given level segment, then strips the
    ''' remaining ".[" and "]" pieces. Example: measuresHUn "[Measures]", level "Sales", name
    ''' "[Measures].[Sales].[Amount]" becomes ".[Amount]", then "Amount]", then "Amount". If the
    ''' prefix does not match, a leading "[" survives, because only ".[" is removed, not a lone "[".
    ''' </summary>
    Private Function CaptionIzUNameGrupeMjera(ByVal UniqueName As String, ByVal ImeLevelaMjere As String) As String
        Dim rez As String = UniqueName
        ' Start 1 and count -1 replace every occurrence. CompareMethod.Text makes the prefix match
        ' ignore case. The two following replaces use the default binary comparison.
        rez = Replace(rez, Me.measuresHUn + ".[" + ImeLevelaMjere + "]", "", 1, -1, CompareMethod.Text)
        rez = Replace(rez, ".[", "")
        rez = Replace(rez, "]", "")
        Return rez
    End Function
    ''' <summary>
    ''' Removes the measures hierarchy prefix and its dot, case-insensitively, then every square
    ''' bracket anywhere in the string. "[Measures].[Amount]" becomes "[Amount]" and then "Amount".
    ''' Brackets inside the member name are removed as well.
    ''' </summary>
    Private Function CaptionIzUNameMjere(ByVal UniqueNameMjere As String) As String
        Dim rez As String = UniqueNameMjere
        rez = Replace(rez, Me.measuresHUn + ".", "", 1, -1, CompareMethod.Text)
        rez = Replace(rez, "[", "")
        rez = Replace(rez, "]", "")
        Return rez
    End Function
    ''' <summary>
    ''' Writes the values into the Measure passed in and returns that same object, so the caller's
    ''' instance is changed. The one caption is used for Name, UniqueName and MemberCaption. The
    ''' optional arguments default to empty strings, zero and False.
    ''' </summary>
    Private Function PopuniMjeruUcitanimPodacima(ByVal mymeasure As Measure, ByVal CaptionMjere As String, ByVal myExpression As String, Optional ByVal MyMDXwithALLExpression As String = "", Optional ByVal MemberChildrenCardinality As Integer = 0, Optional ByVal MemberDefault As Boolean = False, Optional ByVal MemberKey As String = "", Optional ByVal MemberIsPlaceholder As Boolean = False, Optional ByVal MemberIsData As Boolean = False) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Measure
        mymeasure.OlapType = OlapType.Measure
        mymeasure.Name = CaptionMjere
        mymeasure.UniqueName = CaptionMjere
        mymeasure.MemberCaption = CaptionMjere
        mymeasure.MemberChildrenCardinality = MemberChildrenCardinality
        mymeasure.MemberDefault = MemberDefault
        mymeasure.MemberExpression = myExpression
        mymeasure.MemberKey = MemberKey
        mymeasure.MemberIsPlaceholder = MemberIsPlaceholder
        mymeasure.MemberIsData = MemberIsData
        mymeasure.MDXwithALL = MyMDXwithALLExpression
        Return mymeasure
    End Function
    ''' <summary>
    ''' Compares unique names case-insensitively by upper-casing both sides. It returns True at the
    ''' first match, and False when the group has no measures or none match.
    ''' </summary>
    Private Function DaLiPostojiMjeraUnutarGrupe(ByVal MjeraKojuTrazimo As String, ByVal GrupaGdjeTrazimo As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPMeasureGroup) As Boolean
        Dim myMjere As Connectors.MSOlap80.AdomdInterop.Server.Measure
        For Each myMjere In GrupaGdjeTrazimo.Measures
            Dim b As Boolean = myMjere.UniqueName.ToUpper = MjeraKojuTrazimo.ToUpper
            If b Then Return True
        Next
        Return False              ' nisam nasao trazenuj mjeru unutar liste mjera grupe
    End Function
    ''' <summary>
    ''' The message is the first resource text, followed by the source string and a period, a blank
    ''' line, then the second resource text. It is shown modally as an OK-only error box.
    ''' </summary>
    Private Sub ReconstructErrorMessage(Optional ByVal SourceString As String = "")
        Dim msg As String = ""
        msg = My.Resources.CubePlayerLocalization.Z0056_CANNOT_RECONSTRUCT + " " + SourceString + "."
        msg = msg + vbCrLf
        msg = msg + vbCrLf
        msg = msg + My.Resources.CubePlayerLocalization.Z0056_CANNOT_RECONSTRUCT_1 + "."
        msg = msg + vbCrLf
        MessageBox.Show(msg, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub
    ''' <summary>
    ''' Reapplies the resource strings to this control's texts, so calling it again after the
    ''' resource culture changes updates the visible labels. The whole body sits in one Try with an
    ''' empty Catch, so any failure ends the update silently, leaving the remaining texts as they
    ''' were.
    ''' </summary>
    Public Sub ResetLocalization()
        Dim myItem As System.Windows.Forms.ToolStripItem
        Try
            ' Each tooltip field is a heading, a separator line, then explanation lines with
            ' periods appended. The fields must be filled here, before the tool-button blocks
            ' further down copy them into ToolTipText.
            Me.msgPOPUP_MENU_DIMENSION_FUNCTIONS = My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_1 + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_2 + vbCrLf + My.Resources.CubePlayerLocalization.Z0084_HIERARCHY_FUNCTION_3 + "."
            Me.msgPOPUP_MENU_ORGANIZE = My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES_1 + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0082_REORDER_HIERARCHIES_2 + "."
            Me.msgPOPUP_MENU_NEW_SET = My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_1 + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_2 + vbCrLf + My.Resources.CubePlayerLocalization.Z0082_LOCAL_CALCULATED_ELEMENTS_3 + "."
            Me.msgPOPUP_MENU_FUNCTIONS = My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_1 + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_2 + vbCrLf + My.Resources.CubePlayerLocalization.Z0083_DIMENSION_FUNCTION_3 + "."
            Me.msgChangeMeasurePosition = My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS_1 + "." + vbCrLf + My.Resources.CubePlayerLocalization.Z0081_MEASURE_AXIS_2 + "."

            ' Most assignments from here to the dimension menus are not checked for Nothing. If one
            ' of the unchecked controls is missing, everything below is skipped. Controls that may be
            ' absent are handled in the guarded blocks further down.
            Me.MenuDesignerParameter.Text = My.Resources.CubePlayerLocalization.Z0055_PARAMETER
            Me.MenuDelete.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_DELETE
            Me.MenuFind.Text = My.Resources.CubePlayerLocalization.Z0036_FIND

            Me.MenuUseAsWith.Text = My.Resources.CubePlayerLocalization.Z0073_USE_AS_WITH
            Me.MenuMoveElements.Text = My.Resources.CubePlayerLocalization.Z0057_MOVE_ELEMENTS + " ..."
            Me.MenuEdit.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT
            Me.MenuSelectAll.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_SELECT_ALL
            Me.MenuMoveToRows.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_TO_ROWS
            Me.MenuMoveToColumns.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_TO_COLUMNS
            Me.MenuMoveToFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_TO_FILTER
            Me.MenuSwapAxes.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_SWAP_AXES
            ' These four optional menus are assigned again in the guarded blocks below.
            ' MenuMemberFunctions ends up with the member-functions text from the later block, not
            ' the extended-properties text set here.
            If Me.MenuCopyToClipboard IsNot Nothing Then Me.MenuCopyToClipboard.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_COPY
            If Me.MenuReorderTuple IsNot Nothing Then Me.MenuReorderTuple.Text = My.Resources.CubePlayerLocalization.Z0067_REORDER_TUPLE_HIERARCHIES
            If Me.MenuPasteFromClipboard IsNot Nothing Then Me.MenuPasteFromClipboard.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PASTE
            If Me.MenuItemDimFunctions IsNot Nothing Then Me.MenuItemDimFunctions.Text = My.Resources.CubePlayerLocalization.Z0077_HIERARCHY_FUNCTIONS
            Me.MenuMoveUp.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_UP
            Me.MenuMoveDown.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DOWN
            If Me.MenuMemberFunctions IsNot Nothing Then Me.MenuMemberFunctions.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EXTENDED_PROPERTIES
            Me.MenuProperties.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PROPERTIES
            Me.MenuMoveDimensionToRows.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DIMENSION_TO_ROWS
            Me.MenuMoveDimensionToColumns.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DIMENSION_TO_COLUMNS
            Me.MenuMoveDimensionToFilter.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MOVE_DIMENSION_TO_FILTER

            ' The measure template menus are set only when the data type is MeasureData, and they
            ' are not checked for Nothing. In that mode, all of them must exist or the outer Catch
            ' stops the update.
            If (Me.mvarDataType = DataTypeEnum.MeasureData) Then
                Me.MenuCalculatedMeasure.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_MEASURE
                Me.MenuMeasureTemplate_1.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_1
                Me.MenuMeasureTemplate_2.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_2
                Me.MenuMeasureTemplate_3.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_3
                Me.MenuMeasureTemplate_4.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_4
                Me.MenuMeasureTemplate_5.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_5
                Me.MenuMeasureTemplate_6.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_6
                Me.MenuMeasureTemplate_7.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_7
                Me.MenuMeasureTemplate_8.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEASURE_TEMPLATE_8
                Me.MenuMeasureTemplate_ACCUMULATED.Text = My.Resources.CubePlayerLocalization.Z0060_ACCUMULATED
                Me.MenuMeasureTemplate_AVERAGE.Text = My.Resources.CubePlayerLocalization.Z0060_AVERAGE
                ' Templates 10 and 50 receive the same upper-level caption.
                Me.MenuMeasureTemplate_10.Text = My.Resources.CubePlayerLocalization.Z0060_UPPER_LEVEL
                Me.MenuMeasureTemplate_50.Text = My.Resources.CubePlayerLocalization.Z0060_UPPER_LEVEL
                Me.MenuMeasureTemplate_100.Text = My.Resources.CubePlayerLocalization.Z0062_PARALLEL_TIME_MEASURE
                Me.MenuMeasureTemplateMathCalculations_299.Text = My.Resources.CubePlayerLocalization.Z0064_MATH_CALCULATIOS
                Me.MenuMeasureTemplateSimpleCalculations_300.Text = My.Resources.CubePlayerLocalization.Z0063_RELATIVE_CALCULATIONS
                Me.MenuMeasureTemplateSimpleCalculations_200.Text = My.Resources.CubePlayerLocalization.Z0060_SIMPLE_CALCULATIONS
                Me.MenuMeasureSimpleCalculation.Text = My.Resources.CubePlayerLocalization.Z0060_SIMPLE_CALCULATIONS
                ' Takes the title image from ImageList16 by a fixed index. A shorter image list
                ' throws, and the outer Catch ends the update here.
                Me.SHTitle.Image = Me.ImageList16.Images(131)
            End If

            ' The blocks from here on check each control for Nothing, so panels that lack a given
            ' menu or button still get the rest of their texts.
            If (Me.MenuRemoveFunctions IsNot Nothing) Then
                Me.MenuRemoveFunctions.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_REMOVE_FUNCTIONS
            End If
            If (Me.MenuEditFunctions IsNot Nothing) Then
                Me.MenuEditFunctions.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_EDIT
            End If

            ' The functions button gets the composite tooltip built at the top. Its drop-down
            ' items are then renamed in place by their string Tag.
            If (Me.ToolButtonFunctions IsNot Nothing) Then
                Me.ToolButtonFunctions.ToolTipText = Me.msgPOPUP_MENU_FUNCTIONS
                If (Me.ToolButtonFunctions.DropDownItems.Count > 0) Then
                    Try
                        ' The exact type is matched with Is, so subclasses of ToolStripMenuItem
                        ' and items without a string Tag are skipped. An unrecognised tag keeps
                        ' its current text. This inner Try keeps a failure in the loop from
                        ' skipping the remaining assignments.
                        For Each myItem In Me.ToolButtonFunctions.DropDownItems
                            If myItem.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) AndAlso myItem.Tag IsNot Nothing AndAlso myItem.Tag.GetType() Is GetType(System.String) Then
                                Dim tag As String = CStr(myItem.Tag)
                                If tag = "TOPCOUNT" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPCOUNT
                                ElseIf tag = "TOPPERCENT" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPPERCENT
                                ElseIf tag = "TOPSUM" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TOPSUM
                                ElseIf tag = "BOTTOMCOUNT" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMCOUNT
                                ElseIf tag = "BOTTOMPERCENT" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMPERCENT
                                ElseIf tag = "BOTTOMSUM" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_BOTTOMSUM
                                ElseIf tag = "HEAD" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_HEAD
                                ElseIf tag = "TAIL" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_TAIL
                                ElseIf tag = "ORDER" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_ORDER
                                ElseIf tag = "FILTER" Then
                                    myItem.Text = My.Resources.CubePlayerLocalization.Z0002_FUNCTION_FILTER
                                End If
                            End If
                        Next
                    Catch ex As Exception
                    End Try
                End If
            End If

            ' ToolButtonOrganizeDimensions shares the organize tooltip with ToolButtonOrganize
            ' further down.
            If (Me.ToolButtonOrganizeDimensions IsNot Nothing) Then
                Me.ToolButtonOrganizeDimensions.ToolTipText = Me.msgPOPUP_MENU_ORGANIZE
            End If

            If (Me.ToolButtonCreateSet IsNot Nothing) Then
                Me.ToolButtonCreateSet.ToolTipText = Me.msgPOPUP_MENU_NEW_SET
            End If

            If (Me.MenuAggregate IsNot Nothing) Then
                Me.MenuAggregate.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_AGGREGATE
            End If

            If (Me.MenuCreate IsNot Nothing) Then
                Me.MenuCreate.Text = My.Resources.CubePlayerLocalization.Z0045_CREATE_MEMBER
            End If

            If (Me.MenuPasteFromClipboard IsNot Nothing) Then
                Me.MenuPasteFromClipboard.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_PASTE
            End If

            If (Me.MenuItemDimFunctions IsNot Nothing) Then
                Me.MenuItemDimFunctions.Text = My.Resources.CubePlayerLocalization.Z0077_HIERARCHY_FUNCTIONS
            End If

            If (Me.MenuCopyToClipboard IsNot Nothing) Then
                Me.MenuCopyToClipboard.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_COPY
            End If

            If (Me.MenuReorderTuple IsNot Nothing) Then
                Me.MenuReorderTuple.Text = My.Resources.CubePlayerLocalization.Z0067_REORDER_TUPLE_HIERARCHIES
            End If

            If (Me.MenuCreateSet1 IsNot Nothing) Then
                Me.MenuCreateSet1.Text = My.Resources.CubePlayerLocalization.Z0045_CREATE_Set
            End If

            If (Me.MenuTimeFunction IsNot Nothing) Then
                Me.MenuTimeFunction.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_TIME_FUNCTIONS
            End If

            If (Me.MenuMemberFunctions IsNot Nothing) Then
                Me.MenuMemberFunctions.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_MEMBER_FUNCTIONS
            End If

            If (Me.MenuInnerFunctions IsNot Nothing) Then
                Me.MenuInnerFunctions.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_INNER_FUNCTIONS
            End If

            ' MenuUseGenerate is localized only when ToolButtonOrganize exists. The dimensions
            ' button's tooltip is written again here with the same value as above.
            If (Me.ToolButtonOrganize IsNot Nothing) Then
                Me.ToolButtonOrganize.ToolTipText = Me.msgPOPUP_MENU_ORGANIZE
                If (Me.ToolButtonOrganizeDimensions IsNot Nothing) Then
                    Me.ToolButtonOrganizeDimensions.ToolTipText = Me.msgPOPUP_MENU_ORGANIZE
                End If
                If (Me.MenuUseGenerate IsNot Nothing) Then
                    Me.MenuUseGenerate.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_USE_GENERATE_FUNCTION
                End If
            End If
            ' Instead of renaming entries, this drop-down is cleared and PrepareDimFunctions is
            ' called. That happens only when the drop-down already has items; an empty drop-down
            ' is left alone.
            If (Me.ToolButtonDimensionFunctions IsNot Nothing) Then
                Me.ToolButtonDimensionFunctions.ToolTipText = Me.msgPOPUP_MENU_DIMENSION_FUNCTIONS
                If (Me.ToolButtonDimensionFunctions.DropDownItems.Count > 0) Then
                    Me.ToolButtonDimensionFunctions.DropDownItems.Clear()
                    Me.PrepareDimFunctions()
                End If
            End If

            ' Only column and row data get a new caption. Other data types keep their current
            ' Caption.
            If (Me.mvarDataType = DataTypeEnum.ColumnData) Then
                Me.Caption = My.Resources.CubePlayerLocalization.Z0000_ELEMENT_COLUMN
            ElseIf (Me.mvarDataType = DataTypeEnum.RowData) Then
                Me.Caption = My.Resources.CubePlayerLocalization.Z0000_ELEMENT_ROW
            End If

            ' This reads the DataType property, while the checks above read the mvarDataType
            ' field. The row tooltip has an extra blank line before its last part; the column
            ' tooltip does not.
            If Me.DataType = DataTypeEnum.RowData AndAlso Me.ToolButtonNonEmpty IsNot Nothing Then
                Me.ToolButtonNonEmpty.ToolTipText = My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS_0 + vbCrLf + My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS1 + vbCrLf + vbCrLf + My.Resources.CubePlayerLocalization.Z0079_NON_EMPTY_ROWS_2 + "."
            ElseIf Me.DataType = DataTypeEnum.ColumnData AndAlso Me.ToolButtonNonEmpty IsNot Nothing Then
                Me.ToolButtonNonEmpty.ToolTipText = My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS + vbCrLf + "_____________________________________" + vbCrLf + My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_0 + vbCrLf + My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_1 + vbCrLf + My.Resources.CubePlayerLocalization.Z0078_NON_EMPTY_COLS_2 + "."
            End If
        Catch ex As Exception

        End Try
    End Sub

End Class

End Namespace
