' Context-menu handlers for a list view of cube objects. Most of them build a new measure from the
' selected Measure through Measure.MeasureTemplate and add it to the list with DropItemOnListView.
' OnMenuUseAsWith instead switches the selected object between shown and hidden. The handlers
' share the mvarSelectedItem, DataType, Cube, ListViewControl and blocCheckedChange members of the
' class. The parallel-period template (100) runs these steps in order: it collects the time
' hierarchies, lets the user pick one if there are several, asks for a level through
' SelectHierarchyLevelParallelTimeMeasure, writes the parallel settings onto the source measure,
' and then applies the template.
Imports GarroTix.Common.Exceptions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solution
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDataSource
    Inherits BaseToolBarListView

#Region " Membri Privati "

#End Region

#Region " Property "

#End Region

#Region " Costanti "

#End Region

#Region " Metodi Privati "

    ''' <summary>
    ''' Shows the level dialog for one time hierarchy and returns the Level the user accepts. It
    ''' returns Nothing when the user cancels and also when building or showing the dialog throws,
    ''' so callers cannot tell the two cases apart.
    ''' </summary>
    Private Function SelectHierarchyLevelParallelTimeMeasure(ByVal myHeirarhy As Heirarchy) As Level

#Region "Variabili"
        Dim closeState As System.Windows.Forms.CloseReason
        Dim dialogPopupSelectDimensionLevel As Dialogs.MSOlap80.InteropAdomd.DialogSelectDimensionLevel
        Dim dialogPopupMessageBox As Dialogs.MSOlap80.InteropAdomd.MessageBoxDialogForm
        Dim StrValueMetod As String = "ParallelPeriods"
        Dim value As TimeDimensionMemberTypeEnum_Parallel_LEVEL_ATTRIBUTE_VALUES
        Dim varLEVEL_ATTRIBUTE_VALUES As String

        Dim caption As String = ""
        Dim ParameterAllInfo As ArrayList

        Dim uniquenameDimension As String
        Dim uniquenameHeirarchy As String

        Dim nameDimension As String
        Dim nameHeirarchy As String

        Dim level_ As Level
#End Region

        ' These unique names are read outside the Try, so a Nothing hierarchy throws straight to
        ' the caller; menuMeasureTemplate_100_Click checks for Nothing before calling.
        uniquenameHeirarchy = myHeirarhy.UniqueName
        uniquenameDimension = myHeirarhy.Dimension.UniqueName

        Try
            ' Starting from Nothing makes a cancelled dialog return Nothing through the Return
            ' below.
            level_ = Nothing

#Region "REM Select Level"

            dialogPopupSelectDimensionLevel = New Dialogs.MSOlap80.InteropAdomd.DialogSelectDimensionLevel(Cube)
            dialogPopupSelectDimensionLevel.ImageList16 = imageList16
            dialogPopupSelectDimensionLevel.ImageList16Olap = imageList16Olap

            ' An error while limiting the dialog to this dimension and hierarchy is only shown as
            ' a message; the dialog still opens afterwards.
            Try
                dialogPopupSelectDimensionLevel.InitialiseControlState_Time(uniquenameDimension, uniquenameHeirarchy)
            Catch ex As Exception
                MessageBox.Show(ex.Message)
            End Try

            ' Modal with this control as owner; execution waits here until the user closes the
            ' dialog.
            dialogPopupSelectDimensionLevel.ShowDialog(Me)

            ' Acceptance is decided by the dialog's DialogOk flag, not by the DialogResult that
            ' ShowDialog returns.
            If dialogPopupSelectDimensionLevel.DialogOk = True Then
                level_ = dialogPopupSelectDimensionLevel.Level
            End If

            ' The chosen Level has already been copied into level_, so releasing the dialog here
            ' does not lose it.
            dialogPopupSelectDimensionLevel.Close()
            dialogPopupSelectDimensionLevel.Dispose()
            dialogPopupSelectDimensionLevel = Nothing
#End Region

            Return level_

        Catch ex As Exception
            ' Any failure in the block ends up here with a fixed error text; control then falls
            ' through to Return Nothing.
            MessageBox.Show("Select Level - Designer", "CubePalyer", MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Nothing
    End Function

#End Region

#Region " Metodi Pubblici "

#Region "MEASURE TEMPLATE"

    Private Sub MenuMeasureTemplateSimpleCalculations_200_Click(ByVal sender As Object, ByVal e As System.EventArgs) _
            Handles MenuMeasureTemplateSimpleCalculations_200.Click
        ' The sender is forwarded so the target handler can inspect the menu item; the EventArgs
        ' are dropped.
        OnMenuCreateSimpleMeasure(sender, Nothing)
    End Sub

    Private Sub MenuMeasureTemplateMathCalculations_299_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MenuMeasureTemplateMathCalculations_299.Click
        OnMenuCreateMathMeasure(sender, Nothing)
    End Sub

    Private Sub MenuUseAsWith_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuUseAsWith.Click
        ' OnMenuUseAsWith needs the sender to be a ToolStripMenuItem, so this forwarding must keep
        ' it.
        OnMenuUseAsWith(sender, Nothing)
    End Sub


#Region "NEW MEASURE TEMPLATE"

    Private Sub MenuMeasureTemplateSimpleCalculations_300_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
            Handles MenuMeasureTemplateSimpleCalculations_300.Click
        ' The "300" menu entry leads to the relative-measure builder rather than to a
        ' MeasureTemplate call.
        OnMenuCreateRelativeMeasure(sender, Nothing)
    End Sub

#End Region


    ''' <summary>
    ''' Switches the visibility of the object held in mvarSelectedItem and then raises
    ''' PropertyChanged with ItemAdded. Hiding a visible object also clears IsIncluded and unchecks
    ''' the first selected list row. Showing a hidden object only sets IsVisible back to True.
    ''' Exceptions are caught and ignored.
    ''' </summary>
    Private Sub OnMenuUseAsWith(ByVal sender As Object, ByVal e As System.EventArgs)

        ' SelectedItems.Item(0) is read further down, so at least one selected row is required.
        If ListViewControl.SelectedItems.Count <= 0 Then Exit Sub

#Region "Create NEW MEASURE"
        Dim closeState As System.Windows.Forms.CloseReason
        Dim menuItem As ToolStripMenuItem
        Dim StrValueMetod As String
        Dim value As NewMeasureTypeEnum
        Dim NewMeasureCaption As String = ""
        Dim ParameterAllInfo As New ArrayList
        ' The type comparison is exact, so a class derived from ToolStripMenuItem, or a call with
        ' sender Nothing, ends the method here.
        If Not sender Is Nothing AndAlso sender.GetType Is GetType(ToolStripMenuItem) Then
            menuItem = CType(sender, ToolStripMenuItem)

        Else
            Exit Sub
        End If


#End Region

        Try
            Dim utilizza_as_with As Boolean = False

            Dim object_selected As Object
            Dim result As DialogResult

            result = DialogResult.OK

            If result = DialogResult.OK OrElse result = DialogResult.OK Then

                Dim dialogPopupMessageBox As Dialogs.MSOlap80.InteropAdomd.MessageBoxDialogForm

                Dim caption As String

                ' The object comes from mvarSelectedItem, but the checkbox that gets cleared is
                ' the list's first selected row; the code does not compare the two.
                If Not mvarSelectedItem Is Nothing Then
                    object_selected = mvarSelectedItem

                    ' Select Case True runs the first Case whose condition is True. Because
                    ' GetType comparisons are exact, an object of a derived class matches none of
                    ' the cases.
                    Select Case True
                        ' Plain Member, Level and Heirarchy match cases with no body. They are
                        ' left unchanged but still reach the PropertyChanged event below.
                        Case object_selected.GetType Is GetType(Member)
                        Case object_selected.GetType Is GetType(CPMember)
                            ' Example: a visible CPMember becomes IsIncluded False and IsVisible
                            ' False, and its row is unchecked; on the next call it only gets
                            ' IsVisible True.
                            If CType(object_selected, CPMember).IsVisible = True Then
                                CType(object_selected, CPMember).IsIncluded = False
                                CType(object_selected, CPMember).IsVisible = False

                                ' The flag is raised only for the moment Checked is changed, so
                                ' that code reading blocCheckedChange can tell this change came
                                ' from here and not from the user.
                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False

                            Else
                                ' Showing again does not restore IsIncluded or the checkbox; both
                                ' stay cleared until something else sets them.
                                CType(object_selected, CPMember).IsVisible = True
                            End If
                        Case object_selected.GetType Is GetType(CPLevel)
                            If CType(object_selected, CPLevel).IsVisible = True Then
                                CType(object_selected, CPLevel).IsIncluded = False
                                CType(object_selected, CPLevel).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False


                            Else
                                CType(object_selected, CPLevel).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(TimeMember)

                            If CType(object_selected, TimeMember).IsVisible = True Then
                                CType(object_selected, TimeMember).IsIncluded = False
                                CType(object_selected, TimeMember).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, TimeMember).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(RangeMember)
                            If CType(object_selected, RangeMember).IsVisible = True Then
                                CType(object_selected, RangeMember).IsIncluded = False
                                CType(object_selected, RangeMember).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, RangeMember).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(Level)
                        Case object_selected.GetType Is GetType(Measure)
                            Dim remove As Boolean = False

                            ' A measure whose scope is MESURE_SCOPE_MEMORY_ leaves the Select
                            ' untouched, yet the event at the end is still raised for it.
                            If CType(object_selected, Measure).MeasureScope = MeasureScopeEnum.MESURE_SCOPE_MEMORY_ Then Exit Select
                            If CType(object_selected, Measure).IsVisible = True Then
                                CType(object_selected, Measure).IsIncluded = False
                                CType(object_selected, Measure).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, Measure).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(Heirarchy)

                        Case object_selected.GetType Is GetType(LocalCalculatedMember)
                            If CType(object_selected, LocalCalculatedMember).IsVisible = True Then
                                CType(object_selected, LocalCalculatedMember).IsIncluded = False
                                CType(object_selected, LocalCalculatedMember).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, LocalCalculatedMember).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(LocalCalculatedSet)
                            If CType(object_selected, LocalCalculatedSet).IsVisible = True Then
                                CType(object_selected, LocalCalculatedSet).IsIncluded = False
                                CType(object_selected, LocalCalculatedSet).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, LocalCalculatedSet).IsVisible = True
                            End If

                        Case object_selected.GetType Is GetType(NamedSet)
                            If CType(object_selected, NamedSet).IsVisible = True Then
                                CType(object_selected, NamedSet).IsIncluded = False
                                CType(object_selected, NamedSet).IsVisible = False

                                Me.blocCheckedChange = True
                                ListViewControl.SelectedItems.Item(0).Checked = False
                                Me.blocCheckedChange = False
                            Else
                                CType(object_selected, NamedSet).IsVisible = True
                            End If
                    End Select

                    ' Raised once for every non-Nothing selection, whichever case matched,
                    ' including the cases with no body and the memory-scope exit.
                    RaiseEvent PropertyChanged(Me, PropertyEnum.ItemAdded, object_selected)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub


#Region "MEASURE TEMPLATE"

    ''' <summary>
    ''' Builds the parallel-period measure. It finds a time hierarchy, asks for a level in it,
    ''' writes the parallel settings onto the selected Measure and then creates the templated copy.
    ''' Every cancel or failed check ends the handler without adding anything.
    ''' </summary>
    Private Sub menuMeasureTemplate_100_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_100.Click
        Dim ok As Boolean = False
        If ok = True Then
            OnMenuCreateSimpleMeasure(sender, e)
            Exit Sub
        End If

#Region "Create NEW MEASURE"

        ' lv aux
        Dim lvAux As New ListView
        Dim dialogSelectMeasure As Dialogs.MSOlap80.InteropAdomd.DialogPopupSelectMeasure


        Dim hierarchy As Heirarchy
        Dim StrValueMetod As String
        Dim value As NewMeasureTypeEnum

        Dim NewMeasureCaption As String = ""

        Dim ParameterAllInfo As New ArrayList

        Dim hierarchy_uniquename As String = ""
        Dim dimension_uniquename As String = ""
        Dim timeDimension As Dimension

        Dim selected As Boolean = False

        Dim SelectedTimeHierarchies As String()
        ' The unique names of the time hierarchies. Nothing or an empty array leads to the warning
        ' below, and no dialog is opened.
        SelectedTimeHierarchies = GetTimeHierarchies()

        If Not SelectedTimeHierarchies Is Nothing AndAlso SelectedTimeHierarchies.Length > 0 Then
            hierarchy_uniquename = SelectedTimeHierarchies(0)
            ' The first hierarchy is resolved straight away; it is used as it is when it is the
            ' only one.
            hierarchy = Cube.GetHeirarchyFromString(hierarchy_uniquename)

            timeDimension = hierarchy.Dimension
            dimension_uniquename = timeDimension.UniqueName

            ' With two or more hierarchies the user picks one. Each row's Tag holds the Heirarchy
            ' object itself, so the pick can be taken back without another lookup.
            If SelectedTimeHierarchies.Length > 1 Then
                'POPUP MENU SELECT FIRST TIME HIERARCHY

                For Each hi As String In SelectedTimeHierarchies
                    Dim hiHierarchy As Heirarchy = Cube.GetHeirarchyFromString(hi)

                    ' listview item

                    Dim lvi As New ListViewItem
                    ' Shows the hierarchy caption followed by its dimension caption in brackets,
                    ' for example "Calendar(Date)".
                    lvi.Text = hiHierarchy.Caption & "(" & hiHierarchy.Dimension.Caption & ")"
                    lvi.Tag = hiHierarchy
                    lvAux.Items.Add(lvi)

                Next

                dialogSelectMeasure = New Dialogs.MSOlap80.InteropAdomd.DialogPopupSelectMeasure(Me.Cube)
                dialogSelectMeasure.ImageList16 = imageList16
                dialogSelectMeasure.ImageList16Olap = imageList16Olap
                dialogSelectMeasure.InitialiseControlStateListViewTimeHierarchies(lvAux)
                dialogSelectMeasure.SetButtonIcons()
                dialogSelectMeasure.ShowDialog(Me)

                ' If DialogOk is set but Measure is Nothing, the first hierarchy from above is
                ' kept. A result that is not a ListViewItem ends the handler.
                If dialogSelectMeasure.DialogOk = True Then

                    selected = True
                    If Not dialogSelectMeasure.Measure Is Nothing Then
                        If dialogSelectMeasure.Measure.GetType Is GetType(ListViewItem) Then
                            hierarchy = DirectCast(dialogSelectMeasure.Measure, ListViewItem).Tag
                        Else
                            Exit Sub
                        End If


                    End If


                End If
                dialogSelectMeasure.Close()
                dialogSelectMeasure.Dispose()
                dialogSelectMeasure = Nothing

                ' A closed or cancelled pick dialog creates nothing.
                If selected = False Then Exit Sub

            End If
        Else
            MessageBox.Show("You must have at least one time hierarchy in rows or columns.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
            Exit Sub
        End If

        ' Hierarchy can be Nothing here when the name lookup found nothing or the chosen row's Tag
        ' was empty.
        If hierarchy Is Nothing Then
            Exit Sub
        Else
            Dim sl As Level
            Dim uniquenameHierarchy As String = ""
            Dim nameHierarchy As String = ""

            Dim IsMasterLevel As Boolean = False 'scegli un livello dalla dimensione o gerarchia

            ' Nothing means the user cancelled or the level dialog failed; both end the handler
            ' below.
            sl = SelectHierarchyLevelParallelTimeMeasure(hierarchy)
            'caso parallela a livello 
            If sl Is Nothing Then
                Exit Sub
            Else
                Try

                    ' REM Caso livello normale (from cube)
                    If DataType <> DataTypeEnum.MeasureData Then
                        Exit Sub
                    End If

                    If Me.mvarSelectedItem Is Nothing Then Exit Sub
                    If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

                    Dim m As Measure
                    Dim nm As Measure

                    m = CType(Me.mvarSelectedItem, Measure)

                    If m Is Nothing Then Exit Sub

                    ' The parallel settings are written onto the source measure itself, before
                    ' MeasureTemplate is called, so they are in place when the template is built
                    ' from m.
                    m.ParallelLevelUniqueName = sl.UniqueName
                    ' The lag is stored as the string "1", not as a number.
                    m.ParallelLAG = "1"

                    ' Taken from the chosen level's own hierarchy rather than from the hierarchy
                    ' variable above.
                    m.ParallelTimeHierarchy = sl.Heirarchy.UniqueName
                    ' In a .NET format string, % multiplies the value by 100 before formatting.
                    ' For example, 0.125 is shown as "12.50%" and 1234.5 as "123,450.00%".
                    m.FormatString = "#,##0.00%"

                    ' The template constant selects the calculation; the seven further arguments
                    ' are passed as empty strings. A Nothing result stops the handler before
                    ' anything is added.
                    nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_100, "", "", "", "", "", "", "")

                    If nm Is Nothing Then Exit Sub
                    ' The type code is the template number as a string, the same pattern as the
                    ' other handlers ("1" to "8").
                    nm.MeasureTemplateType = "100"

                    ' Adds the new measure to the list; the source measure keeps the parallel
                    ' settings written above.
                    DropItemOnListView(nm, True)

                Catch ex As Exception
                    ' Any exception after the level was chosen shows a fixed message naming this
                    ' handler, and no measure is added.
                    MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_100_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                Finally

                End Try

            End If

#End Region

        End If
    End Sub

    ''' <summary>
    ''' Derives an accumulated-annual measure from the selected measure. Handlers 2 to 8 follow the
    ''' same steps with their own template. Nothing happens unless the data type is MeasureData and
    ''' the selection is exactly a Measure. An exception is shown in a message.
    ''' </summary>
    Private Sub menuMeasureTemplate_1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_1.Click
        Dim ok As Boolean = False
        If ok = True Then
            OnMenuCreateSimpleMeasure(sender, Nothing)
            Exit Sub
        End If

        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            ' The comparison is exact, so an object of a class derived from Measure is rejected
            ' here as well.
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            ' Only the template constant changes between handlers 1 to 8; the other seven
            ' arguments are always empty strings.
            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_1, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            ' The number stored here matches the template constant used above, so the new measure
            ' records which template produced it.
            nm.MeasureTemplateType = "1"

            ' The True argument is passed the same way by every template handler in this class.
            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_1_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Template 2: the new measure is tagged "2".
    ''' </summary>
    Private Sub menuMeasureTemplate_2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_2.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            ' Exact type check: an object of a derived class, or a selection of any other type,
            ' ends the handler without a message.
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_2, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "2"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_2_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 3: the new measure is tagged "3".
    ''' </summary>
    Private Sub menuMeasureTemplate_3_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_3.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            ' A Nothing result from MeasureTemplate ends the handler silently, with no message.
            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_3, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "3"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_3_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 4: the new measure is tagged "4".
    ''' </summary>
    Private Sub menuMeasureTemplate_4_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_4.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_4, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "4"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            ' The message names the handler only; the exception text itself is not shown.
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_4_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 5: the new measure is tagged "5".
    ''' </summary>
    Private Sub menuMeasureTemplate_5_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_5.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_5, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "5"

            ' The new measure is added only after its type code is set, so the list never receives
            ' an untagged templated measure.
            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_5_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 6: the new measure is tagged "6".
    ''' </summary>
    Private Sub menuMeasureTemplate_6_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_6.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_6, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "6"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_6_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 7: the new measure is tagged "7".
    ''' </summary>
    Private Sub menuMeasureTemplate_7_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_7.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_7, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            nm.MeasureTemplateType = "7"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_7_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

    ''' <summary>
    ''' Template 8: the new measure is tagged "8".
    ''' </summary>
    Private Sub menuMeasureTemplate_8_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles MenuMeasureTemplate_8.Click
        Try

            If DataType <> DataTypeEnum.MeasureData Then
                Exit Sub
            End If

            If Me.mvarSelectedItem Is Nothing Then Exit Sub
            If mvarSelectedItem.GetType IsNot GetType(Measure) Then Exit Sub

            Dim m As Measure
            Dim nm As Measure

            m = CType(Me.mvarSelectedItem, Measure)

            If m Is Nothing Then Exit Sub

            nm = m.MeasureTemplate(POPUP_MENU_MEASURE_TEMPLATE_8, "", "", "", "", "", "", "")

            If nm Is Nothing Then Exit Sub

            ' "8" matches POPUP_MENU_MEASURE_TEMPLATE_8 used in the call above.
            nm.MeasureTemplateType = "8"

            DropItemOnListView(nm, True)

        Catch ex As Exception
            MessageBox.Show("Measure template on " & "QueryDesignerDataSource" & " menuMeasureTemplate_8_Click", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
        Finally

        End Try
    End Sub

#End Region

#End Region

#End Region

End Class
End Namespace
