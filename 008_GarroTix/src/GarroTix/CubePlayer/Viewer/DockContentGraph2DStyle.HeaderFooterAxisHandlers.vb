' Event handlers of the 2D graph style panel push each edit from the header, footer, 3D and axis
' controls into the chart held by mvarIQueryGraph2DStyle. Each edit is also copied into the
' matching CPGraph2D object, but only when that object is not Nothing. Every handler returns at
' once while mvarFirstPass is True or the style object is missing, and the axis handlers also
' check each link from Chart2DControl down to the axis before touching it. Several check boxes
' enable or disable their dependent controls and set the Pressed state of a matching main-form
' menu item, so panel and menu agree. The global buttons load, import, save or reset whole
' settings through FormMain.MainForm and its SolutionClient; the load and import paths replace the
' current setting's XML, call the main form's reset and then call InitialiseControlState.
Imports C1.Win.C1Chart
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Query
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Source
Imports GarroTix.CubePlayer.CommonDefinitions
Imports GarroTix.DockingManager
Imports GarroTix.Utility
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Common.Licensing

Namespace GarroTix.CubePlayer.Viewer
Partial Class DockContentGraph2DStyle
    Inherits DockContent

#Region " Form Event Contorl "

#Region " Control Events Header "

    ''' <summary>
    ''' Maps the combo index to a compass side: 0 North, 1 South, 2 East, 3 West. The change is
    ''' applied only while the header is visible, so choosing a side for a hidden header leaves the
    ''' chart as it was.
    ''' </summary>
    Private Sub OnComboHeaderCompass(ByVal sender As Object, ByVal e As EventArgs) Handles CboHeaderCompass.SelectedIndexChanged

        ' While mvarFirstPass is True this handler, like every other field-driven handler here,
        ' does nothing, so values set on the controls in that state never reach the chart.
        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If CboHeaderCompass.SelectedIndex >= 0 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible Then
            ' An index above 3 matches no case, so the header keeps its old side, and that old
            ' side is still copied to the title below.
            Select Case CboHeaderCompass.SelectedIndex
                Case 0
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.North
                Case 1
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.South
                Case 2
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.East
                Case 3
                    mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass = CompassEnum.West
            End Select

            ' The title takes the side read back from the chart rather than from the index, so it
            ' matches what the chart ended up with; for example, index 2 gives East on both.
            If CPGraph2DHeader IsNot Nothing Then
                CPGraph2DHeader.CPGraph2DTitle.Compass = mvarIQueryGraph2DStyle.Chart2DControl.Header.Compass
            End If

        End If

    End Sub

    ''' <summary>
    ''' Copies the text box into the header text on every change, but only while the header is
    ''' visible; text typed while the header is hidden is not written by this handler.
    ''' </summary>
    Private Sub TextBoxHeader_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxHeader.TextChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.Header.Visible Then
            mvarIQueryGraph2DStyle.Chart2DControl.Header.Text = TextBoxHeader.Text
            If CPGraph2DHeader IsNot Nothing Then
                CPGraph2DHeader.CPGraph2DTitle.Title = TextBoxHeader.Text
            End If
        End If

    End Sub

#End Region

#Region " Control Events Footer "

    ''' <summary>
    ''' Shows or hides the footer and enables the footer combo, text box and style tab only while it
    ''' is shown. The footer compass and text handlers below also require Footer.Visible, so they
    ''' act only while the footer is shown.
    ''' </summary>
    Private Sub OnChkShowFooter(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkShowFooter.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        ' GetType compares the exact runtime type, so a sender whose class derives from CheckBox
        ' is ignored rather than cast; the other check box handlers use the same test.
        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible = box.Checked

        CboFooterCompass.Enabled = box.Checked
        TextBoxFooter.Enabled = box.Checked
        TabPanelStyleFooter.TabPanelStyle.Enabled = box.Checked

        ' The footer title is enabled or disabled rather than hidden, following the check box
        ' through its Enabled flag.
        If CPGraph2DFooter IsNot Nothing Then
            CPGraph2DFooter.CPGraph2DTitle.Enabled = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Same mapping as the header combo: 0 North, 1 South, 2 East, 3 West, applied only while the
    ''' footer is visible. Any other index leaves the side unchanged but still copies it to the
    ''' footer title.
    ''' </summary>
    Private Sub OnComboFooterCompass(ByVal sender As Object, ByVal e As EventArgs) Handles CboFooterCompass.SelectedIndexChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If CboFooterCompass.SelectedIndex >= 0 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible Then
            Select Case CboFooterCompass.SelectedIndex
                Case 0
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.North
                Case 1
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.South
                Case 2
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.East
                Case 3
                    mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass = CompassEnum.West
            End Select

            If CPGraph2DFooter IsNot Nothing Then
                CPGraph2DFooter.CPGraph2DTitle.Compass = mvarIQueryGraph2DStyle.Chart2DControl.Footer.Compass
            End If
        End If

    End Sub

    ''' <summary>
    ''' Works like the header text handler: each change goes to Footer.Text and to the footer title,
    ''' but only while the footer is visible.
    ''' </summary>
    Private Sub TextBoxFooter_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TextBoxFooter.TextChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.Footer.Visible Then
            mvarIQueryGraph2DStyle.Chart2DControl.Footer.Text = TextBoxFooter.Text
            If CPGraph2DFooter IsNot Nothing Then
                CPGraph2DFooter.CPGraph2DTitle.Title = TextBoxFooter.Text
            End If
        End If

    End Sub

#End Region

#Region " Control Events Plot "

    ''' <summary>
    ''' Turns the 3D view on or off through Show3D on the style object, then enables the depth,
    ''' elevation and rotation spinners and the shading combo only while 3D is on. The spinner
    ''' handlers also check Chk3DShow, so values changed while 3D is off are not stored.
    ''' </summary>
    Private Sub OnChk3DShow(ByVal MySender As Object, ByVal e As EventArgs) Handles Chk3DShow.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        ' Show3D is set on the style object rather than on the chart directly, unlike the header
        ' and footer handlers.
        mvarIQueryGraph2DStyle.Show3D = box.Checked

        If box.Checked Then
            ud3DDepth.Enabled = True
            ud3DElevation.Enabled = True
            ud3DRotation.Enabled = True
            cbo3DShading.Enabled = True
        Else
            ud3DDepth.Enabled = False
            ud3DElevation.Enabled = False
            ud3DRotation.Enabled = False
            cbo3DShading.Enabled = False
        End If

        ' Keeps the main form's 3D menu button pressed exactly when this check box is checked.
        FormMain.MainForm.MenuGraph2DShow3D.Pressed = box.Checked

        If CPGraph2DPlotAreaView3D IsNot Nothing Then
            CPGraph2DPlotAreaView3D.Enabled = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Depth is stored only while Chk3DShow is checked. Convert.ToInt32 rounds the decimal spinner
    ''' value to the nearest integer, with halves going to the even neighbour, so 12.5 becomes 12
    ''' and 13.5 becomes 14. The same value goes to the style object and to CPGraph2DPlotAreaView3D.
    ''' </summary>
    Private Sub ud3DDepth_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ud3DDepth.ValueChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If Chk3DShow.Checked Then
            mvarIQueryGraph2DStyle.Show3DDepth = Convert.ToInt32(ud3DDepth.Value)
            If Not CPGraph2DPlotAreaView3D Is Nothing Then
                CPGraph2DPlotAreaView3D.Depth = Convert.ToInt32(ud3DDepth.Value)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Follows the same rule as depth: elevation is stored only while 3D is shown and is rounded by
    ''' Convert.ToInt32 before both assignments.
    ''' </summary>
    Private Sub ud3DElevation_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ud3DElevation.ValueChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If Chk3DShow.Checked Then
            mvarIQueryGraph2DStyle.Show3DElevation = Convert.ToInt32(ud3DElevation.Value)
            If Not CPGraph2DPlotAreaView3D Is Nothing Then
                CPGraph2DPlotAreaView3D.Elevation = Convert.ToInt32(ud3DElevation.Value)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Rotation follows the same rule as depth and elevation: it is stored only while Chk3DShow is
    ''' checked and is rounded to an integer first.
    ''' </summary>
    Private Sub ud3DRotation_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ud3DRotation.ValueChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If Chk3DShow.Checked Then
            mvarIQueryGraph2DStyle.Show3DRotation = Convert.ToInt32(ud3DRotation.Value)
            If Not CPGraph2DPlotAreaView3D Is Nothing Then
                CPGraph2DPlotAreaView3D.Rotation = Convert.ToInt32(ud3DRotation.Value)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Maps the shading combo to ShadingEnum: 0 None, 1 ColorDark, 2 ColorLight. Unlike the spinner
    ''' handlers it does not check Chk3DShow, so the shading is stored even while 3D is off.
    ''' </summary>
    Private Sub OnCombo3DShading(ByVal sender As Object, ByVal e As EventArgs) Handles cbo3DShading.SelectedIndexChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If cbo3DShading.SelectedIndex >= 0 Then
            Select Case cbo3DShading.SelectedIndex
                Case 0
                    mvarIQueryGraph2DStyle.Show3DShading = ShadingEnum.None
                Case 1
                    mvarIQueryGraph2DStyle.Show3DShading = ShadingEnum.ColorDark
                Case 2
                    mvarIQueryGraph2DStyle.Show3DShading = ShadingEnum.ColorLight
            End Select
            ' CPGraph2DPlotAreaView3D takes Show3DShading read back from the style object, so an
            ' index above 2 copies the previous shading unchanged.
            If Not CPGraph2DPlotAreaView3D Is Nothing Then
                CPGraph2DPlotAreaView3D.Shading = mvarIQueryGraph2DStyle.Show3DShading
            End If
        End If

    End Sub

#End Region

#Region " Control Events Global "

    ''' <summary>
    ''' Delegates to the main form's schema menu handler with Nothing as sender, so the button
    ''' behaves like the menu command.
    ''' </summary>
    Private Sub OnButtonLoad(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoad.Click

        FormMain.MainForm.OnMenuGraph2DSchema(Nothing, EventArgs.Empty)

    End Sub

    ''' <summary>
    ''' A Nothing result from the local import leaves the current colour schema as it was; otherwise
    ''' the main form loads the imported schema.
    ''' </summary>
    Private Sub OnButtonImportLocal(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImportLocal.Click

        Dim colorSchema As QueryGraphColorSchema = FormMain.MainForm.ImportLocalGraphStyle()
        If colorSchema IsNot Nothing Then
            FormMain.MainForm.LoadColorSchema(colorSchema)
        End If

    End Sub

    ''' <summary>
    ''' The Viewer edition gets the restriction message and never reaches the master import. Other
    ''' editions import the master style and load it in the same way as the local import.
    ''' </summary>
    Private Sub OnButtonImportMaster(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImportMaster.Click

        If FormMain.MainForm.ProductEdition = License.ProductLevelEnum.Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("Import")
            Exit Sub
        End If

        Dim colorSchema As QueryGraphColorSchema = FormMain.MainForm.ImportMasterGraphStyle()
        If colorSchema IsNot Nothing Then
            FormMain.MainForm.LoadColorSchema(colorSchema)
        End If

    End Sub

    ''' <summary>
    ''' Shows the load dialog modally and keeps its chosen setting only when DialogOk is set. The
    ''' setting reference is taken before the dialog is removed from the owned forms and disposed.
    ''' </summary>
    Private Sub OnButtonLoadSettings(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonLoadSettings.Click
        Dim setting As CPGraph2DSetting = Nothing
        Dim dialog As DialogLoadGraph2DSetting

        dialog = New DialogLoadGraph2DSetting

        dialog.InitialiseControlState()
        dialog.ShowDialog(Me)

        If dialog.DialogOk Then
            setting = dialog.CPGraph2DSetting
        End If

        Me.RemoveOwnedForm(dialog)
        dialog.Dispose()
        dialog = Nothing

        ' A dialog closed without confirming leaves setting as Nothing, so the handler ends here
        ' before anything is changed.
        If setting Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            'Detta skall aldrig kunna hända om jag kastar en sådan här...men bäst att alltid ha med den!
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
            'Detta borde ju naturligtvis aldrig hända!!!
            Exit Sub
        End If

        ' The chosen setting's XML is written into the style object's existing setting, so the
        ' style object keeps the same setting instance with new contents.
        mvarIQueryGraph2DStyle.CPGraph2DSetting.SetnnerXML(setting.GetInnerXML)

        'När jag ställer åter på standard så måste jag nollställa allt, så framt det inte redan är nollställt, annars är jag illa ute
        FormMain.MainForm.OnMenuGraph2DReset(Nothing, EventArgs.Empty)

        ' InitialiseControlState runs last, so the panel controls are refreshed after both the XML
        ' copy and the main-form reset.
        InitialiseControlState()

    End Sub

    ''' <summary>
    ''' Follows the same sequence as loading from the dialog, with the setting taken from
    ''' ImportLocalGraphSetting: copy its XML into the current setting, reset through the main form,
    ''' then refresh the panel. Any Nothing along the way ends the handler with nothing changed.
    ''' </summary>
    Private Sub OnButtonImportLocalSetting(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImportLocalSetting.Click

        Dim setting As CPGraph2DSetting = FormMain.MainForm.ImportLocalGraphSetting

        If setting Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
            Exit Sub
        End If

        mvarIQueryGraph2DStyle.CPGraph2DSetting.SetnnerXML(setting.GetInnerXML)

        'När användaren klickar ikapp en ny så måste allt återställas till ett känt utgångsläge
        FormMain.MainForm.OnMenuGraph2DReset(Nothing, EventArgs.Empty)

        InitialiseControlState()

    End Sub

    ''' <summary>
    ''' Works like the local settings import, but the Viewer edition is stopped first with the
    ''' restriction message, before any import runs.
    ''' </summary>
    Private Sub OnButtonImportMasterSetting(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonImportMasterSetting.Click

        If FormMain.MainForm.ProductEdition = License.ProductLevelEnum.Viewer Then
            FormMain.MainForm.EditionRestrictionMessasge("Import")
            Exit Sub
        End If

        Dim setting As CPGraph2DSetting = FormMain.MainForm.ImportMasterGraphSetting

        If setting Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
            Exit Sub
        End If

        mvarIQueryGraph2DStyle.CPGraph2DSetting.SetnnerXML(setting.GetInnerXML)

        'När användaren klickar ikapp en ny så måste allt återställas till ett känt utgångsläge
        FormMain.MainForm.OnMenuGraph2DReset(Nothing, EventArgs.Empty)

        InitialiseControlState()

    End Sub

    ''' <summary>
    ''' Both checks on the style object run before the dialog opens, so without a current setting
    ''' the user is never asked for a name.
    ''' </summary>
    Private Sub OnButtonSaveSetting(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonSaveSetting.Click

        Dim itemName As String = ""
        Dim allowOverwrite As Boolean = False
        Dim dialogOk As Boolean = False

        Dim setting As CPGraph2DSetting = Nothing
        Dim dialog As DialogCreateGraph2dSetting

        If mvarIQueryGraph2DStyle Is Nothing Then
            'Detta skall aldrig kunna hända om jag kastar en sådan här...men bäst att alltid ha med den!
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
            'Detta borde ju naturligtvis aldrig hända!!!
            Exit Sub
        End If

        dialog = New DialogCreateGraph2dSetting

        ' The name and overwrite flag are read while the dialog still exists; after Dispose only
        ' the local copies are used.
        dialog.ShowDialog(Me)

        If dialog.DialogOk Then
            itemName = dialog.ItemName
            allowOverwrite = dialog.AllowOverwrite
            dialogOk = True
        End If

        Me.RemoveOwnedForm(dialog)
        dialog.Dispose()
        dialog = Nothing

        ' An empty name ends the handler even when the dialog reported OK. A dialog that was not
        ' confirmed also ends here, because itemName then stays empty.
        If itemName = "" Then
            Exit Sub
        End If

        If Not dialogOk Then
            Exit Sub
        End If

        ' With overwrite, the entry of that name receives the current XML, and if no entry has
        ' that name RegisterGraphSettings creates one. Without it, RegisterGraphSettings creates a
        ' new entry from the XML.
        If allowOverwrite Then
            setting = FormMain.MainForm.SolutionClient.CPGraph2DSettings.Item(itemName)
            If Not setting Is Nothing Then
                setting.SetnnerXML(mvarIQueryGraph2DStyle.CPGraph2DSetting.GetInnerXML)
            Else
                setting = FormMain.MainForm.SolutionClient.RegisterGraphSettings(itemName, mvarIQueryGraph2DStyle.CPGraph2DSetting.GetInnerXML)
            End If
        Else
            setting = FormMain.MainForm.SolutionClient.RegisterGraphSettings(itemName, mvarIQueryGraph2DStyle.CPGraph2DSetting.GetInnerXML)
        End If

        ' The confirmation is built as the first localized text, a space, the item name, a space,
        ' the second localized text and a full stop. It is shown on both branches above, whatever
        ' setting holds afterwards.
        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00059_GRAPH_STYLE_SAVED_1 & " " & itemName & " " & My.Resources.CubePlayerLocalization.Z00059_GRAPH_STYLE_SAVED_2 & ".", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

        If setting Is Nothing Then
            'Jag har förmodligen avbrutit, göre inget alls
        End If

    End Sub

    ''' <summary>
    ''' Copies the current style's setting XML into the first entry of the solution's setting
    ''' collection, which this handler treats as the default, as its confirmation message says.
    ''' Nothing is copied when the collection is empty or the style has no setting.
    ''' </summary>
    Private Sub OnButtonResetSetting(ByVal sender As Object, ByVal e As EventArgs) Handles ButtonResetSetting.Click

        If FormMain.MainForm.SolutionClient Is Nothing Then
            'Detta borde naturligtvis aldrig hända men man kan ju aldrig veta
            Exit Sub
        End If

        If FormMain.MainForm.SolutionClient.CPGraph2DSettings.Count < 1 Then
            'Detta skall aldrig kunna ske men går tyvärr inte nu att garantera det!
            Exit Sub
        End If

        ' Only entry 0 is overwritten; every other stored entry stays as it is.
        Dim setting As CPGraph2DSetting = FormMain.MainForm.SolutionClient.CPGraph2DSettings.Item(0)

        If setting Is Nothing Then
            'Detta borde naturligtvis aldrig hända men man kan ju aldrig veta
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.CPGraph2DSetting Is Nothing Then
            'Detta borde ju naturligtvis aldrig hända
            Exit Sub
        End If

        ' This copies in the opposite direction to the load handlers: the stored entry receives
        ' the current style's XML, and the panel is neither reset nor refreshed.
        setting.SetnnerXML(mvarIQueryGraph2DStyle.CPGraph2DSetting.GetInnerXML)

        MessageBox.Show(My.Resources.CubePlayerLocalization.Z00059_DEFAULT_STYLE_SET, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Information)

    End Sub

    'Control Events Plot-Tab
    'XAxis

    Private Sub CheckAxisXVisible(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkAxisXVisible.CheckedChanged

        ' Shows or hides the X axis and enables the grid line, reversed, scroll bar, rotation and
        ' compass controls only while it is shown. The compass and rotation handlers also require
        ' AxisX.Visible, so they do nothing while the axis is hidden.
        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        ' The chain Chart2DControl, ChartArea, AxisX is checked link by link, and any Nothing ends
        ' the handler before the sender is examined; the other axis handlers use the same chain.
        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        ' The chart axis and AxisXVisible on the style object receive the same value, so the two
        ' agree after each click.
        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible = box.Checked
        mvarIQueryGraph2DStyle.AxisXVisible = box.Checked

        ChkGridLinesAxisXMajor.Enabled = box.Checked
        ChkGridLinesAxisXMinor.Enabled = box.Checked
        ChkAxisXReversed.Enabled = box.Checked
        ChkAxisXScrollBar.Enabled = box.Checked
        NUDAxisXRotation.Enabled = box.Checked
        CboAxisXCompass.Enabled = box.Checked

        ' Keeps the main form's X axis menu button pressed exactly when the axis is shown.
        FormMain.MainForm.MenuGraph2DShowAxisX.Pressed = box.Checked

        If CPGraph2DChartAreaAxisX IsNot Nothing Then
            CPGraph2DChartAreaAxisX.Visible = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Reverses the X axis direction and keeps the main-form menu button and
    ''' CPGraph2DChartAreaAxisX in step with the check box.
    ''' </summary>
    Private Sub CheckAxisXReversed(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkAxisXReversed.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Reversed = box.Checked

        FormMain.MainForm.MenuGraph2DShowAxisXReversed.Pressed = box.Checked

        If CPGraph2DChartAreaAxisX IsNot Nothing Then
            CPGraph2DChartAreaAxisX.Reversed = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' The grid line handlers set only the chart and CPGraph2DChartAreaAxisX; unlike the visibility
    ''' and reversal handlers, they touch no menu item.
    ''' </summary>
    Private Sub CheckGridLinesAxisXMajor(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkGridLinesAxisXMajor.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMajor.Visible = box.Checked

        If CPGraph2DChartAreaAxisX IsNot Nothing Then
            CPGraph2DChartAreaAxisX.GridMajor = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Sets the minor X grid lines on the chart and on CPGraph2DChartAreaAxisX, with the same
    ''' checks as the major grid handler.
    ''' </summary>
    Private Sub CheckGridLinesAxisXMinor(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkGridLinesAxisXMinor.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.GridMinor.Visible = box.Checked

        If CPGraph2DChartAreaAxisX IsNot Nothing Then
            CPGraph2DChartAreaAxisX.GridMinor = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Shows or hides the X axis scroll bar; CPGraph2DChartAreaAxisX gets the same flag through its
    ''' Scrollbar property.
    ''' </summary>
    Private Sub CheckAxisXScrollBar(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkAxisXScrollBar.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = DirectCast(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.ScrollBar.Visible = box.Checked

        If CPGraph2DChartAreaAxisX IsNot Nothing Then
            CPGraph2DChartAreaAxisX.Scrollbar = box.Checked
        End If

    End Sub


    ''' <summary>
    ''' Only two sides exist for the X axis: index 0 sets North, 1 sets South, and any other index
    ''' changes nothing. CPGraph2DChartAreaAxisX gets the integer index, 0 or 1, rather than the
    ''' CompassEnum value.
    ''' </summary>
    Private Sub OnComboAxisXCompass(ByVal sender As Object, ByVal e As EventArgs) Handles CboAxisXCompass.SelectedIndexChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If CboAxisXCompass.SelectedIndex >= 0 AndAlso mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible Then
            Select Case CboAxisXCompass.SelectedIndex
                Case 0
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = CompassEnum.North
                    If CPGraph2DChartAreaAxisX IsNot Nothing Then
                        CPGraph2DChartAreaAxisX.Compass = 0
                    End If
                Case 1
                    mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Compass = CompassEnum.South
                    If CPGraph2DChartAreaAxisX IsNot Nothing Then
                        CPGraph2DChartAreaAxisX.Compass = 1
                    End If
            End Select

        End If

    End Sub

    ''' <summary>
    ''' Applies the label rotation only while the X axis is visible. If the conversion or the
    ''' assignment throws, the rotation falls back to 0. Convert.ToInt32 rounds halves to even, so
    ''' 22.5 gives 22.
    ''' </summary>
    Private Sub NUDAxisXRotation_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles NUDAxisXRotation.ValueChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.Visible Then
            Try
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = Convert.ToInt32(NUDAxisXRotation.Value)
            Catch ex As Exception
                mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation = 0
            End Try
            ' CPGraph2DChartAreaAxisX reads AnnotationRotation back from the chart, so it holds 0
            ' after the fallback and the applied value otherwise.
            If CPGraph2DChartAreaAxisX IsNot Nothing Then
                CPGraph2DChartAreaAxisX.AnnotationRotation = mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisX.AnnotationRotation
            End If
        End If

    End Sub

    'Control Events Plot-Tab
    'YAxis

    Private Sub CheckAxisYVisible(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkAxisYVisible.CheckedChanged

        ' Does for the Y axis what the X axis handler does: shows or hides the axis and enables
        ' its dependent controls only while it is shown. Only the chart, the main-form menu and
        ' CPGraph2DChartAreaAxisY are updated.
        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Visible = box.Checked

        ChkGridLinesAxisYMajor.Enabled = box.Checked
        ChkGridLinesAxisYMinor.Enabled = box.Checked
        ChkAxisYReversed.Enabled = box.Checked
        ChkAxisYScrollBar.Enabled = box.Checked
        NUDAxisYRotation.Enabled = box.Checked
        CboAxisYCompass.Enabled = box.Checked

        FormMain.MainForm.MenuGraph2DShowAxisY.Pressed = box.Checked

        If CPGraph2DChartAreaAxisY IsNot Nothing Then
            CPGraph2DChartAreaAxisY.Visible = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Reverses the Y axis and keeps the main-form menu button and CPGraph2DChartAreaAxisY in step
    ''' with the check box.
    ''' </summary>
    Private Sub CheckAxisYReversed(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkAxisYReversed.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.Reversed = box.Checked

        FormMain.MainForm.MenuGraph2DShowAxisYReversed.Pressed = box.Checked

        If CPGraph2DChartAreaAxisY IsNot Nothing Then
            CPGraph2DChartAreaAxisY.Reversed = box.Checked
        End If

    End Sub

    ''' <summary>
    ''' Sets the major Y grid lines on the chart and on CPGraph2DChartAreaAxisY, with the same
    ''' checks as the other axis handlers.
    ''' </summary>
    Private Sub CheckGridLinesAxisYMajor(ByVal MySender As Object, ByVal e As EventArgs) Handles ChkGridLinesAxisYMajor.CheckedChanged

        If mvarFirstPass Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea Is Nothing Then
            Exit Sub
        End If

        If mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY Is Nothing Then
            Exit Sub
        End If

        If MySender Is Nothing Then
            Exit Sub
        End If

        If Not MySender.GetType Is GetType(CheckBox) Then
            Exit Sub
        End If

        Dim box As CheckBox = CType(MySender, CheckBox)

        mvarIQueryGraph2DStyle.Chart2DControl.ChartArea.AxisY.GridMajor.Visible = box.Checked

        If CPGraph2DChartAreaAxisY IsNot Nothing Then
            CPGraph2DChartAreaAxisY.GridMajor = box.Checked
        End If

    End Sub

#End Region

#End Region

End Class
End Namespace
