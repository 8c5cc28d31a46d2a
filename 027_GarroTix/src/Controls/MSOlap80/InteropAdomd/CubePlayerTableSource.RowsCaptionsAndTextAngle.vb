' Context-menu handlers for the query grid: they reset row heights, switch merged-rows mode on and
' off, rename hierarchy and member captions, and set or clear per-hierarchy text style. Most
' handlers write each setting twice, once into IQueryTableStyle through SetValue and once into the
' matching QueryTableResult field or collection, so the stored style and the live result agree
' before the grid is rebuilt. The menu item's Tag carries a hierarchy, a QueryTableParserMember or
' an ADOMD Member, and the hierarchy or member unique name resolved from it becomes the key into
' HierarchyChangedCaptions or HierarchyStyleCollection. The grid is then redrawn, mostly inside
' GridQueryControl.BeginUpdate/EndUpdate. On its normal path each handler ends by setting
' GridQueryResults.Col back to mvarMouseCol.
#Region " Imports "
Imports GarroTix.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext

Imports C1.Win.C1FlexGridPrintable
Imports C1.C1Preview
Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Ribbon
Imports C1.Win.C1Chart
Imports C1.Win.C1Chart3D
Imports System.Drawing
Imports System.Drawing.Font
Imports System.Drawing.Drawing2D
Imports Microsoft.AnalysisServices.AdomdClient

Imports Microsoft.VisualBasic.Compatibility
Imports System.Linq
Imports Microsoft.Office.Interop
Imports Microsoft.Office.Interop.Excel
Imports Microsoft.Office.Interop.PowerPoint
Imports System.Runtime.InteropServices
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.OrionModels
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Imports GarroTix.Common.TypeLibUtils
Imports GarroTix.CP3.Expressions
Imports C1.Win.C1Input

Imports GarroTix.Utility
#End Region

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource

#Region " Variables "
#End Region

#Region " Reset Rows / Columns "
#Region " Columns "
    ''' <summary>
    ''' Clears the table-wide row height: the style store and QueryTableResult both get -1 with the
    ''' row-height flag False, and then the whole cell set is redisplayed.
    ''' </summary>
    Private Sub OnRowsReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        ' The exact-type test rejects subclasses of ToolStripMenuItem as well as any other sender,
        ' so only a plain menu item click gets past here.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        ' Both copies are written before DisplayCellSet runs, so the rebuild reads the cleared
        ' height and the stored style keeps the same values.
        IQueryTableStyle.SetValue("RowHeight", -1)
        IQueryTableStyle.SetValue("DoWeHaveRowhight", False)
        QueryTableResult.RowHeight = -1
        QueryTableResult.DoWeHaveRowheight = False

        ' The rebuild and the fixed column widths run between BeginUpdate and EndUpdate so the
        ' grid paints once; Redraw is switched back on after EndUpdate.
        GridQueryControl.BeginUpdate()
        Me.DisplayCellSet(True)
        Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryControl.Redraw = True
        ' Puts the current column back to the one under the mouse when the menu opened, since the
        ' rebuild can move it.
        GridQueryResults.Col = mvarMouseCol
    End Sub
#End Region

#Region " Rows "
    ''' <summary>
    ''' Removes the height override of the single row under the mouse and redisplays, leaving other
    ''' rows' heights in place.
    ''' </summary>
    Private Sub OnRowReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        ' With an empty collection nothing is removed and the style store is not rewritten.
        If QueryTableResult.RowHeightCollection.Count > 0 Then
            ' The key is the grid row minus GridRowNumberCorrection, e.g. mouse row 7 with a
            ' correction of 2 removes key 5; a row with no override leaves the collection
            ' unchanged.
            If QueryTableResult.RowHeightCollection.ContainsKey(mvarMouseRow - GridRowNumberCorrection) Then
                QueryTableResult.RowHeightCollection.Remove(mvarMouseRow - GridRowNumberCorrection)
            End If
            ' The collection is written back even when no key was removed, so the store always
            ' matches QueryTableResult after this call.
            IQueryTableStyle.SetValue("HeaderRowHightCollection", QueryTableResult.RowHeightCollection)
        End If

        ' Same redraw sequence as OnRowsReset: full redisplay, fixed column widths, then EndUpdate
        ' and Redraw.
        GridQueryControl.BeginUpdate()
        Me.DisplayCellSet(True)
        Me.SetTableExtendedTableProperties_SetFixColumnWidth(True)
        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryControl.Redraw = True
        GridQueryResults.Col = mvarMouseCol

    End Sub
#End Region

#End Region

#Region "Select Merge Rows Mode/Columns Mode"

#Region " Rows "
    ''' <summary>
    ''' Turns merged-rows mode on in both the style store and QueryTableResult, then reapplies only
    ''' the finishing pass of the result instead of a full DisplayCellSet.
    ''' </summary>
    Private Sub OnMergeRowsMode(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        Dim HierarchyName As String = "", Handled As Boolean = True
        Dim HierarchyUniqueName As String = "", LevelName As String = "", TupleString As String = "", ElementString As String = ""

        ' The flag must be set before ShowQueryTableResult_Finalize, which is the step that reads
        ' it here.
        IQueryTableStyle.SetValue("DoIHaveMergedRowsMode", True)
        QueryTableResult.DoIHaveMergedRowsMode = True

        GridQueryControl.BeginUpdate()
        QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()


        Me.IfMiniActive()
        GridQueryResults.Col = mvarMouseCol
    End Sub
#End Region

#Region " Columns "
    ''' <summary>
    ''' Turns merged-rows mode off; unlike the merge handler it rebuilds the whole cell set and
    ''' refreshes, without BeginUpdate/EndUpdate or IfMiniActive.
    ''' </summary>
    Private Sub OnUnMergeRowsMode(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        Dim HierarchyName As String = "", Handled As Boolean = True
        Dim HierarchyUniqueName As String = "", LevelName As String = "", TupleString As String = "", ElementString As String = ""

        ' The flag goes into the store and QueryTableResult before the rebuild so the grid is
        ' drawn unmerged.
        IQueryTableStyle.SetValue("DoIHaveMergedRowsMode", False)
        QueryTableResult.DoIHaveMergedRowsMode = False

        Me.DisplayCellSet(False)


        GridQueryControl.Refresh()

        GridQueryResults.Col = mvarMouseCol
    End Sub

#End Region

#End Region

#Region " Reset Hierachy caption"
    ''' <summary>
    ''' Lets the user rename the caption shown for a hierarchy; the new caption is stored in
    ''' HierarchyChangedCaptions under the hierarchy unique name and the grid is refinished.
    ''' </summary>
    Private Sub OnHierarchyChangeCaption(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        ' A menu item without a Tag has no hierarchy to rename, so nothing happens.
        If MenuItem Is Nothing Then Return
        If MenuItem.Tag Is Nothing Then Return

        Dim Handled As Boolean = True
        Dim HierarchyUniqueName As String = ""
        Dim ElementUniqueName As String = ""
        Dim LevelUniqueName As String = ""
        Dim HierarchyName As String = ""
        Dim ElementCaption As String = ""

        Try
            ' Select Case True takes the first case whose exact type matches; a Tag of any other
            ' type leaves the unique name and caption empty.
            Select Case True
                ' A hierarchy Tag supplies its unique name and caption directly.
                Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                    Dim SelectedHierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
                    SelectedHierarchy = CType(MenuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                    If SelectedHierarchy Is Nothing Then Return
                    HierarchyUniqueName = SelectedHierarchy.UniqueName
                    ElementCaption = SelectedHierarchy.Caption
                Case MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim SelectedMember As Microsoft.AnalysisServices.AdomdClient.Member
                    SelectedMember = CType(MenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If SelectedMember Is Nothing Then Return
                    Try
                        ' For an ADOMD member the hierarchy is looked up in the current cube by
                        ' member unique name first, then by its level name; each lookup swallows
                        ' its exception, so a failure just leaves the name empty.
                        HierarchyUniqueName = Me.mvarCurrentCube.MemberFromUniqueName(SelectedMember.UniqueName).HierarchyUniqueName
                    Catch ex As Exception
                    End Try
                    If HierarchyUniqueName = "" Then
                        Try
                            HierarchyUniqueName = Me.mvarCurrentCube.LevelFromUniqueName(SelectedMember.LevelName).HierarchyUniqueName
                        Catch ex As Exception
                        End Try
                    End If
                    ' When both lookups fail the user is told and the handler stops before any
                    ' dialog opens.
                    If HierarchyUniqueName = "" Then
                        System.Windows.Forms.MessageBox.Show("There was an error obtaining hierarchy name." & vbNewLine _
                                                             & "element will not be colorized.", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If
                    ElementCaption = SelectedMember.Caption
                    ElementUniqueName = SelectedMember.UniqueName
                    LevelUniqueName = SelectedMember.LevelName
            End Select
        Catch ex As Exception

        End Try
        ' If an override already exists for this hierarchy, the dialog starts from that override
        ' instead of the server caption.
        If QueryTableResult.DoIHierarchyChangedCaption = True Then
            If QueryTableResult.HierarchyChangedCaptions.ContainsKey(HierarchyUniqueName) = True Then
                ElementCaption = QueryTableResult.HierarchyChangedCaptions(HierarchyUniqueName)
            End If
        End If
        Dim MyCaption As GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmRename
        ' The rename dialog is seeded with the current caption both in its constructor and as
        ' OldName.
        MyCaption = New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmRename("A", ElementCaption)
        MyCaption.ImageList16 = Me.ImageList16
        MyCaption.SetButtonIcons()
        MyCaption.OldName = ElementCaption
        ' ShowDialog is modal; the result is read from DialogResult after it returns.
        MyCaption.ShowDialog(Me)
        Dim MyActionDiscarded As Boolean = False
        Dim NewHierarchyCaption As String = ""
        If MyCaption.DialogResult = Windows.Forms.DialogResult.OK Then
            NewHierarchyCaption = MyCaption.NewName
        Else
            MyActionDiscarded = True
        End If
        ' The form is closed and disposed on both the OK and the cancel path before the cancel
        ' returns.
        MyCaption.Close()
        MyCaption.Dispose()
        MyCaption = Nothing
        ' A cancelled dialog changes nothing and skips the redraw.
        If MyActionDiscarded = True Then Return
        ' The expression reads as (NewHierarchyCaption = "") = False, i.e. only a non-empty name
        ' is stored; an empty name on OK stores nothing but still refreshes the grid.
        If NewHierarchyCaption = "" = False Then
            ' Remove comes before Add so an existing key is replaced rather than added twice.
            If QueryTableResult.HierarchyChangedCaptions.ContainsKey(HierarchyUniqueName) = True Then
                QueryTableResult.HierarchyChangedCaptions.Remove(HierarchyUniqueName)
            End If
            QueryTableResult.HierarchyChangedCaptions.Add(HierarchyUniqueName, NewHierarchyCaption)
            ' The flag and the whole dictionary are saved together so a later rebuild knows to
            ' apply the overrides.
            IQueryTableStyle.SetValue("DoIHierarchyChangedCaption", True)
            IQueryTableStyle.SetValue("HierarchyChangedCaption", QueryTableResult.HierarchyChangedCaptions)
            QueryTableResult.DoIHierarchyChangedCaption = True
        End If
        ' ShowQueryTableResult_Finalize redraws the grid with the caption overrides now in
        ' QueryTableResult.
        GridQueryControl.BeginUpdate()
        QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryResults.Col = mvarMouseCol

    End Sub
    ''' <summary>
    ''' Drops every caption override, hierarchy and member alike since both share
    ''' HierarchyChangedCaptions, and redraws the captions.
    ''' </summary>
    Private Sub OnHierarchyChangeCaptionReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        ' Clearing first means the store receives an empty collection together with the False
        ' flag.
        QueryTableResult.HierarchyChangedCaptions.Clear()
        IQueryTableStyle.SetValue("DoIHierarchyChangedCaption", False)
        IQueryTableStyle.SetValue("HierarchyChangedCaption", QueryTableResult.HierarchyChangedCaptions)
        QueryTableResult.DoIHierarchyChangedCaption = False

        GridQueryControl.BeginUpdate()
        ' The reset pass runs before DisplayHierarchyCaption, so captions are restored first and
        ' then drawn from the now empty override set.
        QueryTableResult.DisplayHierarchyCaptionReset(GridQueryControl, False)
        QueryTableResult.DisplayHierarchyCaption(GridQueryControl, False)
        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryResults.Col = mvarMouseCol
    End Sub
#End Region

#Region " Member Change Caption "
    ''' <summary>
    ''' Renames the caption of a single member; the override is keyed by the member unique name and
    ''' goes into the same dictionary as hierarchy captions.
    ''' </summary>
    Private Sub OnMemberChangeCaption(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If MenuItem Is Nothing Then Return
        If MenuItem.Tag Is Nothing Then Return

        Dim Handled As Boolean = True
        Dim HierarchyUniqueName As String = ""
        Dim ElementUniqueName As String = ""
        Dim LevelUniqueName As String = ""
        Dim HierarchyName As String = ""
        Dim ElementCaption As String = ""
        Dim LevelName As String

        Try
            Select Case True
                ' A QueryTableParserMember already carries its hierarchy, caption, unique name and
                ' level, so no cube lookup is needed.
                Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Dim SelectedMember4 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                    SelectedMember4 = CType(MenuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    If SelectedMember4 Is Nothing Then Return
                    HierarchyUniqueName = SelectedMember4.HierarchyUniqueName

                    ElementCaption = SelectedMember4.Caption
                    ElementUniqueName = SelectedMember4.UniqueName
                    LevelUniqueName = SelectedMember4.LevelUniqueName
                ' An ADOMD member resolves its hierarchy through the cube in the same two-step way
                ' as OnHierarchyChangeCaption.
                Case MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim SelectedMember As Microsoft.AnalysisServices.AdomdClient.Member
                    SelectedMember = CType(MenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If SelectedMember Is Nothing Then Return
                    Try
                        HierarchyUniqueName = Me.mvarCurrentCube.MemberFromUniqueName(SelectedMember.UniqueName).HierarchyUniqueName
                    Catch ex As Exception
                    End Try
                    If HierarchyUniqueName = "" Then
                        Try
                            HierarchyUniqueName = Me.mvarCurrentCube.LevelFromUniqueName(SelectedMember.LevelName).HierarchyUniqueName
                        Catch ex As Exception
                        End Try
                    End If
                    ' Without a hierarchy name the handler warns and returns before opening the
                    ' dialog.
                    If HierarchyUniqueName = "" Then
                        System.Windows.Forms.MessageBox.Show("There was an error obtaining hierarchy name." & vbNewLine _
                                                             & "element will not be colorized.", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If
                    ElementCaption = SelectedMember.Caption
                    ElementUniqueName = SelectedMember.UniqueName
                    LevelUniqueName = SelectedMember.LevelName
            End Select
        Catch ex As Exception

        End Try

        Dim MyCaption As GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmRename
        ' Unlike OnHierarchyChangeCaption, the dialog starts from the member's own caption even
        ' when an override is already stored for it.
        MyCaption = New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmRename("A", ElementCaption)
        MyCaption.ImageList16 = Me.ImageList16
        MyCaption.SetButtonIcons()
        MyCaption.OldName = ElementCaption
        MyCaption.ShowDialog(Me)
        Dim MyActionDiscarded As Boolean = False
        Dim NewHierarchyCaption As String = ""
        If MyCaption.DialogResult = Windows.Forms.DialogResult.OK Then
            NewHierarchyCaption = MyCaption.NewName
        Else
            MyActionDiscarded = True
        End If
        MyCaption.Close()
        MyCaption.Dispose()
        MyCaption = Nothing
        ' Cancel returns after the form has been closed and disposed.
        If MyActionDiscarded = True Then Return
        ' Only a non-empty new name is stored; the key is the member unique name, not the
        ' hierarchy name.
        If NewHierarchyCaption = "" = False Then
            If QueryTableResult.HierarchyChangedCaptions.ContainsKey(ElementUniqueName) = True Then
                QueryTableResult.HierarchyChangedCaptions.Remove(ElementUniqueName)
            End If
            ' Member captions go into the same HierarchyChangedCaptions dictionary, keyed by the
            ' member unique name, so the caption stored for its hierarchy stays.
            QueryTableResult.HierarchyChangedCaptions.Add(ElementUniqueName, NewHierarchyCaption)
            ' The flag and dictionary are saved together so rebuilds apply member overrides as
            ' well.
            IQueryTableStyle.SetValue("DoIHierarchyChangedCaption", True)
            IQueryTableStyle.SetValue("HierarchyChangedCaption", QueryTableResult.HierarchyChangedCaptions)
            QueryTableResult.DoIHierarchyChangedCaption = True
        End If

        '-----------------------------------

        If QueryTableResult.CPColumnQueryHierarchies(HierarchyUniqueName) Is Nothing = False Then
            Handled = False
        End If



        LevelName = ""

        ' The finishing pass redraws the grid with the new member caption.
        GridQueryControl.BeginUpdate()
        QueryTableResult.ShowQueryTableResult_Finalize(GridQueryControl)
        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryResults.Col = mvarMouseCol

    End Sub
#End Region

#Region "Set Text Angle"
    ''' <summary>
    ''' Opens the text style dialog for the hierarchy behind the clicked cell, seeds it from that
    ''' cell's current style, and stores the chosen direction, colours and font flags as one string
    ''' in HierarchyStyleCollection under the hierarchy unique name.
    ''' </summary>
    Private Sub OnTextAngleSet(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""
        If sender Is Nothing Then Return
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then Return

        Dim MenuItem As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        If MenuItem Is Nothing Then Return
        If MenuItem.Tag Is Nothing Then Return

        Dim TheHierarchyStyleString As String

        Dim mycaption As String = "", Handled As Boolean = True
        Dim HierarchyUniqueName As String = "", ElementUniqueName As String = "", LevelUniqueName As String = "", HierarchyName As String = ""
        Dim HierarchyObject As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy
        Dim SelectedMember4 As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
        Dim SelectedMember As Microsoft.AnalysisServices.AdomdClient.Member

        Try
            ' Handled is False when drilling on columns and True when drilling on rows or when
            ' neither flag is set; it is passed to SetHierarchyStyle.
            If myDrillOnColumns = True Then
                Handled = False
            ElseIf myDrillOnRows = True Then
                Handled = True
            End If
            Select Case True
                ' A hierarchy Tag is used as is; both member kinds resolve their hierarchy object
                ' through GetHeirarchyFromString on the current cube.
                Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                    HierarchyObject = CType(MenuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy)
                Case MenuItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    SelectedMember4 = CType(MenuItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    If SelectedMember4 Is Nothing Then Return
                    HierarchyUniqueName = SelectedMember4.HierarchyUniqueName
                    HierarchyObject = Me.mvarCurrentCube.GetHeirarchyFromString(HierarchyUniqueName)
                Case MenuItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    SelectedMember = CType(MenuItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                    If SelectedMember Is Nothing Then Return
                    Try
                        HierarchyUniqueName = Me.mvarCurrentCube.MemberFromUniqueName(SelectedMember.UniqueName).HierarchyUniqueName
                    Catch ex As Exception
                    End Try
                    If HierarchyUniqueName = "" Then
                        Try
                            HierarchyUniqueName = Me.mvarCurrentCube.LevelFromUniqueName(SelectedMember.LevelName).HierarchyUniqueName
                        Catch ex As Exception
                        End Try
                    End If
                    If HierarchyUniqueName = "" Then
                        System.Windows.Forms.MessageBox.Show("There was an error obtaining hierarchy name." & vbNewLine _
                                                             & "element will not be colorized.", "CubePlayer", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Error)
                        Return
                    End If
                    ' If the lookup throws, the outer Catch leaves HierarchyObject empty and the
                    ' check below ends the handler.
                    HierarchyObject = mvarCurrentCube.GetHeirarchyFromString(HierarchyUniqueName)
            End Select
        Catch ex As Exception

        End Try

        ' With no hierarchy object there is nothing to key the style by, so the dialog is never
        ' shown.
        If HierarchyObject Is Nothing Then Return

        Dim HierarchyCellStylePropertyForm As GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmHIerarchyTextStyle
        ' The dialog is built with an empty caption.
        HierarchyCellStylePropertyForm = New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmHIerarchyTextStyle("A", mycaption)
        HierarchyCellStylePropertyForm.ImageList16 = Me.ImageList16
        HierarchyCellStylePropertyForm.SetButtonIcons()
        Dim myAngel As String = "", isBold As String = "NO", isItalic As String = "NO"
        Dim IsUnderline As String = "NO", isStrike As String = "NO"
        Dim myCellStyle As C1.Win.C1FlexGrid.CellStyle

        ' The style is read from the cell under the mouse; a cell with no style ends the handler
        ' after disposing the form, so the dialog never opens.
        myCellStyle = GridQueryControl.GetCellStyle(mvarMouseRow, mvarMouseCol)
        If myCellStyle Is Nothing Then
            HierarchyCellStylePropertyForm.Dispose()
            Return
        End If

        HierarchyCellStylePropertyForm.cStyle = myCellStyle
        ' The radio button matching the current text direction is preselected; any other direction
        ' leaves them as the form sets them.
        If myCellStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Up Then
            HierarchyCellStylePropertyForm.rbUp.Checked = True
        ElseIf myCellStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Normal Then
            HierarchyCellStylePropertyForm.rbHorizontal.Checked = True
        ElseIf myCellStyle.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Down Then
            HierarchyCellStylePropertyForm.rbDown.Checked = True
        End If
        Dim FinalStylePropertyForm2 As New FontStyle
        ' Font styles are compared for exact equality, so a combination not listed here, such as
        ' Bold with Underline or anything including Strikeout, leaves the check boxes as the form
        ' sets them.
        If myCellStyle.Font.Style = (System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline) Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = True
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = True
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = True
        ElseIf myCellStyle.Font.Style = (System.Drawing.FontStyle.Bold Or System.Drawing.FontStyle.Italic) Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = True
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = True
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = False
        ElseIf myCellStyle.Font.Style = System.Drawing.FontStyle.Bold Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = True
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = False
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = False
        ElseIf myCellStyle.Font.Style = (System.Drawing.FontStyle.Italic Or System.Drawing.FontStyle.Underline) Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = False
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = True
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = True
        ElseIf myCellStyle.Font.Style = System.Drawing.FontStyle.Italic Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = False
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = True
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = False
        ElseIf myCellStyle.Font.Style = System.Drawing.FontStyle.Underline Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = False
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = False
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = True
        ElseIf myCellStyle.Font.Style = System.Drawing.FontStyle.Regular Then
            HierarchyCellStylePropertyForm.ChkBold.Checked = False
            HierarchyCellStylePropertyForm.ChkItalic1.Checked = False
            HierarchyCellStylePropertyForm.ChkUnderline.Checked = False
        End If
        If myCellStyle.Font.Style = System.Drawing.FontStyle.Strikeout Then
        End If
        HierarchyCellStylePropertyForm.ShowDialog(Me)

        Dim MyActionDiscarded As Boolean = False
        Dim FormatString1 As String

        Dim ForeColorT As Color
        Dim BackColorT As Color
        ' Only an OK result reads the choices; colours come from the form's cStyle after the user
        ' has edited it.
        If HierarchyCellStylePropertyForm.DialogResult = Windows.Forms.DialogResult.OK Then
            FormatString1 = HierarchyCellStylePropertyForm.MeasureFormat
            ForeColorT = HierarchyCellStylePropertyForm.cStyle.ForeColor
            BackColorT = HierarchyCellStylePropertyForm.cStyle.BackColor
            ' With no direction button checked the angle stays an empty string in the style
            ' string.
            If HierarchyCellStylePropertyForm.rbUp.Checked = True Then
                myAngel = "UP"
            ElseIf HierarchyCellStylePropertyForm.rbHorizontal.Checked = True Then
                myAngel = "HORIZONTAL"
            ElseIf HierarchyCellStylePropertyForm.rbDown.Checked = True Then
                myAngel = "DOWN"
            End If
            ' Bold, underline and italic start as "NO" and become "YES" only for a checked box.
            If HierarchyCellStylePropertyForm.ChkBold.Checked = True Then
                isBold = "YES"
            End If
            If HierarchyCellStylePropertyForm.ChkUnderline.Checked = True Then
                IsUnderline = "YES"
            End If
            If HierarchyCellStylePropertyForm.ChkItalic1.Checked = True Then
                isItalic = "YES"
            End If
        Else
            MyActionDiscarded = True
        End If
        ' The form is closed and disposed before the cancel check, so it is released on both
        ' paths.
        HierarchyCellStylePropertyForm.Close()
        HierarchyCellStylePropertyForm.Dispose()
        HierarchyCellStylePropertyForm = Nothing
        If MyActionDiscarded = True Then Return

        ' The key is taken from the hierarchy object, which also fills it for a hierarchy Tag,
        ' where no name was set above.
        HierarchyUniqueName = HierarchyObject.UniqueName
        TheHierarchyStyleString = ""
        ' Builds a semicolon-separated list of name:value pairs, e.g.
        ' "TextDirection:UP;ForeColor:-16777216;BackColor:-1;Bold:YES;Underline:NO;Italic:NO;" for
        ' black text on white, since ToArgb gives -16777216 for black and -1 for white.
        TheHierarchyStyleString = "TextDirection:" & myAngel & ";ForeColor:" & ForeColorT.ToArgb().ToString & ";BackColor:" & BackColorT.ToArgb().ToString & ";Bold:" & isBold & ";Underline:" & IsUnderline & ";Italic:" & isItalic & ";"
        ' An existing entry is removed before Add so each hierarchy keeps a single style string.
        If QueryTableResult.HierarchyStyleCollection.ContainsKey(HierarchyUniqueName) = True Then
            QueryTableResult.HierarchyStyleCollection.Remove(HierarchyUniqueName)
            QueryTableResult.HierarchyStyleCollection.Add(HierarchyUniqueName, TheHierarchyStyleString)
        Else
            QueryTableResult.HierarchyStyleCollection.Add(HierarchyUniqueName, TheHierarchyStyleString)
        End If

        ' The stored flag follows the collection's count, and the collection is saved in both
        ' branches.
        If QueryTableResult.HierarchyStyleCollection.Count > 0 Then
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryTableResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", True)
            QueryTableResult.DoWeHaveHierarchyStyleCollection = True
        Else
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryTableResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
            QueryTableResult.DoWeHaveHierarchyStyleCollection = False
        End If

        GridQueryControl.BeginUpdate()

        ' Only this hierarchy's style string is applied to the grid, with Handled from the drill
        ' direction, and then AutoSizeRandC runs on the grid.
        QueryTableResult.SetHierarchyStyle(GridQueryControl, Handled, HierarchyObject, TheHierarchyStyleString)
        QueryTableResult.AutoSizeRandC(GridQueryControl)
        GridQueryControl.Redraw = True

        GridQueryControl.EndUpdate()
        Me.IfMiniActive()
        GridQueryResults.Col = mvarMouseCol

    End Sub
#End Region

#Region "Reset Text Angle"
    ''' <summary>
    ''' Removes every hierarchy style and rebuilds the whole cell set; unlike the other handlers it
    ''' does not check the sender, so any caller triggers the reset.
    ''' </summary>
    Private Sub OnTextAngleReset(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim mySubName As String = ""

        ' The collection is cleared before it is saved so the store keeps an empty set with the
        ' flag False.
        QueryTableResult.HierarchyStyleCollection.Clear()


        IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryTableResult.HierarchyStyleCollection)
        IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
        QueryTableResult.DoWeHaveHierarchyStyleCollection = False
        ' A full DisplayCellSet is used because the removed styles are no longer in the collection
        ' to be undone one by one.
        DisplayCellSet(True)

        GridQueryControl.Redraw = True
        GridQueryResults.Col = mvarMouseCol

    End Sub
#End Region

End Class
End Namespace
