' Handles the static report grid's context-menu actions. It sets, clears or resets the text style
' (direction, colors, bold, italic, underline) of a hierarchy, assigns a color to a member, and
' opens a find dialog. The style and color handlers read the object stored in the clicked menu
' item's Tag, show a modal dialog, and turn the choice into a delimited string. That string is
' written both to QueryStaticResult and to IQueryTableStyle before the grid is repainted.
' Hierarchy styles live in a dictionary keyed by hierarchy unique name. Member colors live in
' RowColors or ColumnColors strings, with "||||" between entries and "||" between fields.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerStaticReportTableSource
    Inherits CubePlayerStaticReportBaseSource

#Region "#FUnctions"
    ''' <summary>
    ''' Only a Tag of exact type QueryStaticReportHierarchy sets QME, so only that kind of menu item
    ''' reaches the dialog. The dialog is preloaded from the cell under mvarMouseRow and
    ''' mvarMouseCol. On OK, the hierarchy's entry in HierarchyStyleCollection is replaced and that
    ''' hierarchy is restyled in the grid.
    ''' </summary>
    Private Sub OnTextAngleSet(sender As Object, e As EventArgs)
        If (sender Is Nothing) Then
            Exit Sub
        End If

        ' Comparing with Is GetType tests the exact runtime type, so a class derived from
        ' ToolStripMenuItem is rejected as well.
        If (Not sender.[GetType]() Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then
            Exit Sub
        End If

        Dim mystrip As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        If (mystrip Is Nothing) Then
            Return
        End If

        If (mystrip.Tag Is Nothing) Then
            Exit Sub
        End If

        Dim ColorHierarchy As String = ""

        Dim DrillOnColumns As Boolean = True

        Dim ForeSet As Color
        Dim BackSet As Color

        Dim UName As String = ""
        Dim UniqueName As String = ""

        Dim CName As String = ""
        Dim LUName As String = ""
        Dim CaptionName As String = ""

        Dim QME As QueryStaticReportHierarchy = Nothing

        Try

            ' The flag is the opposite of myDrillOnColumns: drilling on columns gives False,
            ' drilling on rows gives True, and when neither field is set it keeps its True
            ' default.
            If myDrillOnColumns Then
                DrillOnColumns = False
            Else
                If myDrillOnRows Then
                    DrillOnColumns = True
                End If
            End If

            ' Select Case True runs the first case whose test is True. The tests compare exact
            ' types, so a Tag of any other type matches no case and leaves QME as Nothing.
            Select Case True
                Case mystrip.Tag.GetType() Is GetType(QueryStaticReportHierarchy)
                    QME = CType(mystrip.Tag, QueryStaticReportHierarchy)
                    UniqueName = QME.HierarchyUniqueName
                    Exit Select
                ' A parser member only supplies UniqueName; QME stays Nothing, so the check after
                ' the Try returns before any dialog is shown.
                Case mystrip.Tag.GetType() Is GetType(QueryTableParserMember)
                    Dim ParserMember As QueryTableParserMember = CType(mystrip.Tag, QueryTableParserMember)
                    If (ParserMember Is Nothing) Then
                        Return
                    End If
                    UniqueName = ParserMember.HierarchyUniqueName
                    Exit Select
                Case mystrip.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim AdomdMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(mystrip.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    If (AdomdMember Is Nothing) Then
                        Return
                    End If

                    Try
                    Catch e1 As Exception
                    End Try

                    If (String.IsNullOrEmpty(UniqueName)) Then
                        Try
                        Catch e2 As Exception
                        End Try
                    End If

                    ' With no hierarchy name, the user is told that the element will not be
                    ' colorized and the handler stops.
                    If (String.IsNullOrEmpty(UniqueName)) Then
                        MessageBox.Show("There was an error obtaining hierarchy name." & vbCrLf & "element will not be colorized.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return
                    End If
            End Select

        Catch ex As Exception
            ' do nothing
        End Try


        ' Every path that did not set QME, including an exception swallowed by the Catch above,
        ' ends here without showing the dialog.
        If (QME Is Nothing) Then
            Return
        End If


        ' The dialog exists from this point on, so each later exit has to dispose it, as the
        ' missing-style branch below does.
        Dim frmClrPicker As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmHIerarchyTextStyle("A", UName)

        frmClrPicker.ImageList16 = Me.ImageList16
        frmClrPicker.SetButtonIcons()

        Dim TextDirection As String = ""
        Dim TextBol As String = "NO"
        Dim TextIT As String = "NO"
        Dim TextUn As String = "NO"
        Dim TextSTh As String = "NO"  '' not present

        ' The cell style at the last recorded mouse position is the source for the dialog's
        ' initial state; without a style there is nothing to preload.
        Dim Acs As C1.Win.C1FlexGrid.CellStyle = Me.GridQueryControl.GetCellStyle(mvarMouseRow, mvarMouseCol)
        If (Acs Is Nothing) Then
            frmClrPicker.Dispose()
            Exit Sub
        End If
        ' After OK, the colors are read back from the dialog's cStyle rather than from Acs.
        frmClrPicker.cStyle = Acs
        Dim myFont As System.Drawing.Font
        Dim myStyle As FontStyle = Nothing

        ' Create or retrieve a font object.
        myFont = New Font(Acs.Font.FontFamily, Acs.Font.Size, FontStyle.Bold Or FontStyle.Italic Or FontStyle.Strikeout)
        myFont.Dispose()

        ' The check boxes are set only when the style equals one of these exact combinations. Any
        ' other value, such as Bold Or Underline or any style that includes Strikeout, matches no
        ' branch and leaves the boxes as the dialog set them.
        If Acs.Font.Style = (Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline) Then
            frmClrPicker.ChkBold.Checked = True
            frmClrPicker.ChkItalic1.Checked = True
            frmClrPicker.ChkUnderline.Checked = True
        Else
            If Acs.Font.Style = (Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic) Then
                frmClrPicker.ChkBold.Checked = True
                frmClrPicker.ChkItalic1.Checked = True
                frmClrPicker.ChkUnderline.Checked = False
            Else
                If Acs.Font.Style = (Drawing.FontStyle.Bold) Then
                    frmClrPicker.ChkBold.Checked = True
                    frmClrPicker.ChkItalic1.Checked = False
                    frmClrPicker.ChkUnderline.Checked = False
                Else
                    If Acs.Font.Style = (Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline) Then
                        frmClrPicker.ChkBold.Checked = False
                        frmClrPicker.ChkItalic1.Checked = True
                        frmClrPicker.ChkUnderline.Checked = True
                    Else
                        If Acs.Font.Style = (Drawing.FontStyle.Italic) Then
                            frmClrPicker.ChkBold.Checked = False
                            frmClrPicker.ChkItalic1.Checked = True
                            frmClrPicker.ChkUnderline.Checked = False
                        Else
                            If Acs.Font.Style = (Drawing.FontStyle.Underline) Then
                                frmClrPicker.ChkBold.Checked = False
                                frmClrPicker.ChkItalic1.Checked = False
                                frmClrPicker.ChkUnderline.Checked = True
                            Else
                                If Acs.Font.Style = (Drawing.FontStyle.Regular) Then
                                    frmClrPicker.ChkBold.Checked = False
                                    frmClrPicker.ChkItalic1.Checked = False
                                    frmClrPicker.ChkUnderline.Checked = False
                                End If
                            End If
                        End If
                    End If
                End If
            End If
        End If
        If Acs.Font.Style = (Drawing.FontStyle.Strikeout) Then
            ' do nothing 
        End If

        ' Only the Up, Normal and Down directions map onto a radio button; any other direction
        ' leaves the buttons untouched.
        If Acs.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Up Then
            frmClrPicker.rbUp.Checked = True
        Else
            If Acs.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Normal Then
                frmClrPicker.rbHorizontal.Checked = True
            Else
                If Acs.TextDirection = C1.Win.C1FlexGrid.TextDirectionEnum.Down Then
                    frmClrPicker.rbDown.Checked = True
                End If
            End If
        End If


        ' The dialog is modal and owned by this control, so the code below runs only after it
        ' closes; DialogResult is then read from the form.
        frmClrPicker.ShowDialog(Me)
        Dim FormCls As Boolean = False
        If frmClrPicker.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ColorHierarchy = frmClrPicker.MeasureFormat

            ForeSet = frmClrPicker.cStyle.ForeColor
            BackSet = frmClrPicker.cStyle.BackColor

            ' upper

            If frmClrPicker.rbUp.Checked Then
                ' The buttons are tested in the order Up, Horizontal, Down. If none is checked,
                ' TextDirection stays empty and the stored string contains "TextDirection:;".
                TextDirection = "UP"
            Else
                If frmClrPicker.rbHorizontal.Checked Then
                    TextDirection = "HORIZONTAL"
                Else
                    If frmClrPicker.rbDown.Checked Then
                        TextDirection = "DOWN"
                    End If
                End If
            End If

            ' Each flag starts as "NO" and becomes "YES" only for a checked box; TextSTh is never
            ' written into the style string.
            If frmClrPicker.ChkBold.Checked Then
                TextBol = "YES"
            End If
            If frmClrPicker.ChkUnderline.Checked Then
                TextUn = "YES"
            End If
            If frmClrPicker.ChkItalic1.Checked Then
                TextIT = "YES"
            End If

        Else
            ' Any result other than OK, for example Cancel or closing the window, is treated as a
            ' cancel; the form is still closed and disposed before the return below.
            FormCls = True
        End If

        frmClrPicker.Close()
        frmClrPicker.Dispose()
        frmClrPicker = Nothing

        If FormCls Then
            Return
        End If

        If Not (FormCls) Then
            ' The key is taken again from QME, the same object that was used to build the dialog.
            UniqueName = QME.HierarchyUniqueName
            Dim LookupStyle As String = ""

            ' Colors are stored as signed ARGB integers. For example, Up with black text on white
            ' and only Bold gives
            ' "TextDirection:UP;ForeColor:-16777216;BackColor:-1;Bold:YES;Underline:NO;Italic:NO;".
            LookupStyle = "TextDirection:" + TextDirection + ";ForeColor:" + ForeSet.ToArgb().ToString() + ";BackColor:" + BackSet.ToArgb().ToString() + ";Bold:" + TextBol + ";Underline:" + TextUn + ";Italic:" + TextIT + ";"

            ' Removing and then adding keeps at most one style string per hierarchy; the last one
            ' chosen wins.
            If (QueryStaticResult.HierarchyStyleCollection.ContainsKey(UniqueName)) Then
                QueryStaticResult.HierarchyStyleCollection.Remove(UniqueName)
                QueryStaticResult.HierarchyStyleCollection.Add(UniqueName, LookupStyle)
            Else
                QueryStaticResult.HierarchyStyleCollection.Add(UniqueName, LookupStyle)
            End If

            ' The flag follows whether the dictionary has entries. It is written under the same
            ' key names as in the reset handlers, so IQueryTableStyle and QueryStaticResult always
            ' agree.
            If QueryStaticResult.HierarchyStyleCollection.Count > 0 Then
                IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryStaticResult.HierarchyStyleCollection)
                IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", True)
                QueryStaticResult.DoWeHaveHierarchyStyleCollection = True
            Else
                IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryStaticResult.HierarchyStyleCollection)
                IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
                QueryStaticResult.DoWeHaveHierarchyStyleCollection = False
            End If
            ' Painting is suspended while the hierarchy is restyled and rows and columns are
            ' resized; EndUpdate repaints once afterwards.
            GridQueryControl.BeginUpdate()

            ' Only the new style string is applied, together with QME and the axis flag. The reset
            ' handlers instead rebuild the whole grid through DisplayCellSet.
            QueryStaticResult.SetHierarchyStyle(Me.GridQueryControl, DrillOnColumns, QME, LookupStyle)

            QueryStaticResult.AutoSizeRandC(Me.GridQueryControl)

            GridQueryControl.Redraw = True
            GridQueryControl.EndUpdate()
            ' Check if miniGraph was active
            IfMiniActive()

            ' Pending window messages, such as the repaint, are processed before the column is set
            ' again.
            Application.DoEvents()
            ' This will assure the grid is complete Modified
            Me.GridQueryResults.Col = mvarMouseCol

        End If

    End Sub

    ''' <summary>
    ''' OnTextAngleReset: Clears the text style of all hierarchies
    ''' </summary>
    Private Sub OnTextAngleReset(sender As Object, e As EventArgs)

        Dim ColorHierarchy As String = ""

        ' The dictionary is created when missing, so Clear and the SetValue calls never receive
        ' Nothing.
        If QueryStaticResult.HierarchyStyleCollection Is Nothing Then
            QueryStaticResult.HierarchyStyleCollection = New Generic.Dictionary(Of String, String)
        End If

        QueryStaticResult.HierarchyStyleCollection.Clear()
        IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryStaticResult.HierarchyStyleCollection)
        IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
        QueryStaticResult.DoWeHaveHierarchyStyleCollection = False
        ' After the collection is emptied and both flags are False, the grid is redrawn from
        ' scratch by the base class rather than cell by cell.
        MyBase.DisplayCellSet()
        GridQueryControl.Redraw = True
        ' This will assure the grid is complete Modified
        Me.GridQueryResults.Col = mvarMouseCol
        Return
    End Sub

    ''' <summary>
    ''' OnTextAngleResetOneHierarchy
    ''' </summary>
    Private Sub OnTextAngleResetOneHierarchy(sender As Object, e As EventArgs)
        ' Tags are resolved as in OnTextAngleSet. Again, only a QueryStaticReportHierarchy tag
        ' gets past the QME check, and only that hierarchy's entry is removed.
        If (sender Is Nothing) Then
            Exit Sub
        End If

        If (Not sender.[GetType]() Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then
            Exit Sub
        End If

        Dim mystrip As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        If (mystrip Is Nothing) Then
            Return
        End If

        If (mystrip.Tag Is Nothing) Then
            Exit Sub
        End If

        Dim ColorHierarchy As String = ""

        Dim DrillOnColumns As Boolean = True

        Dim UniqueName As String = ""

        Dim QME As QueryStaticReportHierarchy = Nothing

        Try

            If myDrillOnColumns Then
                DrillOnColumns = False
            Else
                If myDrillOnRows Then
                    DrillOnColumns = True
                End If
            End If


            Select Case True

                Case mystrip.Tag.GetType() Is GetType(QueryStaticReportHierarchy)
                    QME = CType(mystrip.Tag, QueryStaticReportHierarchy)
                    UniqueName = QME.HierarchyUniqueName
                    Exit Select
                Case mystrip.Tag.GetType() Is GetType(QueryTableParserMember)
                    Dim ParserMember As QueryTableParserMember = CType(mystrip.Tag, QueryTableParserMember)
                    If (ParserMember Is Nothing) Then
                        Return
                    End If
                    UniqueName = ParserMember.HierarchyUniqueName
                    Exit Select
                Case mystrip.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim AdomdMember As Microsoft.AnalysisServices.AdomdClient.Member = CType(mystrip.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    If (AdomdMember Is Nothing) Then
                        Return
                    End If

                    Try
                    Catch e1 As Exception
                    End Try

                    If (String.IsNullOrEmpty(UniqueName)) Then
                        Try
                        Catch e2 As Exception
                        End Try
                    End If

                    If (String.IsNullOrEmpty(UniqueName)) Then
                        MessageBox.Show("There was an error obtaining hierarchy name." & vbCrLf & "element will not be colorized.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return
                    End If
            End Select

        Catch ex As Exception

        End Try


        ' Any other Tag type, or an exception inside the Select, ends the handler with nothing
        ' changed.
        If (QME Is Nothing) Then
            Return
        End If

        UniqueName = QME.HierarchyUniqueName

        ' HierarchyStyleCollection must already exist here, because only OnTextAngleReset creates
        ' it when it is missing. Resetting a hierarchy that has no entry leaves the dictionary
        ' unchanged but still redraws.
        If (QueryStaticResult.HierarchyStyleCollection.ContainsKey(UniqueName)) Then
            QueryStaticResult.HierarchyStyleCollection.Remove(UniqueName)
        End If

        ' Removing the only styled hierarchy leaves the count at 0, so both flags switch to False
        ' and no hierarchy styling remains recorded.
        If QueryStaticResult.HierarchyStyleCollection.Count > 0 Then
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryStaticResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", True)
            QueryStaticResult.DoWeHaveHierarchyStyleCollection = True
        Else
            IQueryTableStyle.SetValue("HierarchyStyleCollection", QueryStaticResult.HierarchyStyleCollection)
            IQueryTableStyle.SetValue("DoWehaveHierarchyStyleCollection", False)
            QueryStaticResult.DoWeHaveHierarchyStyleCollection = False
        End If

        ' The full redisplay brings the grid back in line with the remaining entries.
        MyBase.DisplayCellSet()

        GridQueryControl.Redraw = True
        ' This will assure the grid is complete Modified
        Me.GridQueryResults.Col = mvarMouseCol

        Return
    End Sub

    ''' <summary>
    ''' Asks for a color for the member in the clicked item's Tag. It then builds a four-field
    ''' entry, merges it into the RowColors or ColumnColors string for the hierarchy's axis, and
    ''' finalizes the grid again.
    ''' </summary>
    Private Sub OnFormatColor(sender As Object, e As EventArgs)

        ' Only with a debugger attached, a red Splitter is docked at the bottom of this control;
        ' each call adds another one.
        If Debugger.IsAttached Then
            Dim mySplit As New Splitter
            Me.Controls.Add(mySplit)
            mySplit.BackColor = System.Drawing.Color.Red
            mySplit.Width = 100
            mySplit.Dock = DockStyle.Bottom
        End If

        Dim ColorHierarchy As String = ""

        If (sender Is Nothing) Then
            Exit Sub
        End If

        If (Not sender.[GetType]() Is GetType(System.Windows.Forms.ToolStripMenuItem)) Then
            Exit Sub
        End If

        Dim mystrip As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)

        If (mystrip Is Nothing) Then
            Return
        End If

        If (mystrip.Tag Is Nothing) Then
            Exit Sub
        End If

        Dim DrillOnColumns As Boolean = True

        Dim UName As String = ""
        Dim UniqueName As String = ""

        Dim CName As String = ""
        Dim LUName As String = ""
        Dim LevelUName As String = ""
        Try

            Select Case True

                ' For a report member, CName holds the hierarchy unique name, UName the caption,
                ' LUName the member unique name and LevelUName the level unique name; these become
                ' the fields of the color entry.
                Case mystrip.Tag.GetType() Is GetType(QueryStaticReportMember)
                    Dim QME As QueryStaticReportMember = CType(mystrip.Tag, QueryStaticReportMember)
                    If (QME Is Nothing) Then
                        Return
                    End If
                    CName = QME.HierarchyUniqueName
                    UName = QME.MemberCaption
                    LUName = QME.MemberUniqueName
                    LevelUName = QME.LevelUniqueName
                    Exit Select
                ' For an ADOMD member, an empty CName stops the handler with a message. Otherwise
                ' the caption, unique name and level name are taken from the Member.
                Case mystrip.Tag.GetType() Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                    Dim QME As Microsoft.AnalysisServices.AdomdClient.Member = CType(mystrip.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                    If (QME Is Nothing) Then
                        Return
                    End If

                    Try
                    Catch e1 As Exception
                    End Try

                    If (String.IsNullOrEmpty(CName)) Then
                        Try
                        Catch e2 As Exception
                        End Try
                    End If

                    If (String.IsNullOrEmpty(CName)) Then
                        MessageBox.Show("There was an error obtaining hierarchy name." & vbCrLf & "element will not be colorized.", "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Hand)
                        Return
                    End If
                    UName = QME.Caption
                    LUName = QME.UniqueName
                    LevelUName = QME.LevelName

            End Select

        Catch ex As Exception
        End Try


        ' No check on the Tag type follows the Select, so an unmatched Tag still opens the dialog,
        ' with all names empty.
        Dim frmClrPicker As New GarroTix.Dialogs.MSOlap80.InteropAdomd.FrmSelectColor("A", UName)
        frmClrPicker.ImageList16 = Me.ImageList16
        frmClrPicker.SetButtonIcons()

        ' The dialog starts from this control's current cell colors.
        frmClrPicker.CellForeColor = CellForeColor
        frmClrPicker.CellBackColor = CellBackColor

        frmClrPicker.ShowDialog(Me)
        Dim FormCls As Boolean = False
        ' Only OK continues; MeasureFormat supplies the color part of the entry.
        If frmClrPicker.DialogResult = System.Windows.Forms.DialogResult.OK Then

            ColorHierarchy = frmClrPicker.MeasureFormat
        Else
            FormCls = True
        End If

        frmClrPicker.Close()
        frmClrPicker.Dispose()
        frmClrPicker = Nothing

        If FormCls Then Return

        ' Build ColorHierarchy Back if Not empty to Keep it as string to Store The RowColors or the ColumnColors
        ' It has to have the 4 shown structure with the 4 || between Color element
        ' 6 - RowColors = " CaptionName || UniqueName || Name || Color ||||CaptionName || UniqueName || Name || Color " 
        If (Not String.IsNullOrEmpty(ColorHierarchy)) Then
            ' For example, CName "[Product].[Category]", LUName "[Product].[Category].&[4]", UName
            ' "Bikes" and format "C" give
            ' "[Product].[Category]||[Product].[Category].&[4]||Bikes||C".
            ColorHierarchy = CName & "||" & LUName & "||" & UName & "||" & ColorHierarchy
            ' The match is case-insensitive; when the marker is present, the level unique name is
            ' appended to the end of the whole entry.
            If (ColorHierarchy.ToLower().Contains("5 - levelUN||".ToLower())) Then
                ColorHierarchy = ColorHierarchy & LevelUName
            End If
        End If
        ' Add to ROws or Columns depending if its on Rows or Columns Hierarchy
        ' If Hierarchy could be both , only one should be used, should be defined what is more important for the application.
        ' Array QueryContext.ColumnHeirarchies and QueryContext.RowHeirarchies includes the Hierarchy UniqueName, or any different string id

        DrillOnColumns = True
        ' Rows are tested second, so a hierarchy found on both axes is treated as a row. If
        ' neither lookup returns a value, the True default also selects rows. True here means the
        ' entry goes to RowColors.
        If QueryStaticResult.ColumnHeirarchies(CName) IsNot Nothing Then
            DrillOnColumns = False
        End If

        If QueryStaticResult.RowHeirarchies(CName) IsNot Nothing Then
            DrillOnColumns = True
        End If

        ' DrillOnColumns must be a variable which will declare the hierarchy as a collumn or row position.
        ' It could be on both.
        ' ColorHierarchy is a string withe the following type contents:
        ' CaptionName || UniqueName || Name || Color 
        ' Hierarchy Could contain many sets of special...
        ' RowColors = " CaptionName || UniqueName || Name || Color ||||CaptionName || UniqueName || Name || Color "
        ' ColumnColors = " CaptionName || UniqueName || Name || Color ||||CaptionName || UniqueName || Name || Color "
        Dim TheColors As String = ""

        If DrillOnColumns Then

            ' Stored colors are used only when their flag is set; otherwise merging starts from an
            ' empty string. For example, "" becomes "||||E". A later entry with the same first
            ' three fields is first removed from "||||E", so the result is "||||E2" and not
            ' "||||E||||E2".
            If (IQueryTableStyle.GetValue(Of Boolean)("DoIHaveRowColors")) Then
                TheColors = IQueryTableStyle.GetValue(Of String)("RowColors")
            End If
            TheColors = CheckAndRemoveSameRow(ColorHierarchy, TheColors)
            TheColors = TheColors & "||||" & ColorHierarchy
            ' The flag and the string are kept in step in both QueryStaticResult and
            ' IQueryTableStyle.
            QueryStaticResult.DoIHaveRowColors = True
            IQueryTableStyle.SetValue("DoIHaveRowColors", True)
            IQueryTableStyle.SetValue("RowColors", TheColors)
            QueryStaticResult.RowColorsMembersSet = TheColors
        Else
            If (IQueryTableStyle.GetValue(Of Boolean)("DoIHaveColumnColors")) Then
                TheColors = IQueryTableStyle.GetValue(Of String)("ColumnColors")
            End If
            ' This is the same remove-then-append merge as the row branch, written as one
            ' expression for ColumnColors.
            TheColors = CheckAndRemoveSameRow(ColorHierarchy, TheColors) + "||||" + ColorHierarchy
            QueryStaticResult.DoIHaveColumnColors = True
            IQueryTableStyle.SetValue("DoIHaveColumnColors", True)
            IQueryTableStyle.SetValue("ColumnColors", TheColors)
            QueryStaticResult.ColumnColorsMembersSet = TheColors
        End If
        ' Finalizing the result inside BeginUpdate and EndUpdate reapplies the stored colors with
        ' a single repaint.
        GridQueryControl.BeginUpdate()

        QueryStaticResult.ShowQueryTableResult_Finalize(Me.GridQueryControl)

        GridQueryControl.EndUpdate()
        ' Check if miniGraph was active
        IfMiniActive()

        ' This will assure the grid is complete Modified
        Me.GridQueryResults.Col = mvarMouseCol

    End Sub

    ''' <summary>
    ''' Stores the grid and QueryStaticResult in the ggrid and qtr fields and gives both to a new
    ''' find dialog held in finder. Each call replaces the previous dialog.
    ''' </summary>
    Public Sub ShowFind()
        Try

            Dim Obj As Object = Nothing
            Dim ReturnValues As Boolean = False
            Dim ComFrom As Boolean = False

            ggrid = GridQueryControl ' this is the reference to the instance flex
            qtr = QueryStaticResult

            finder = Nothing

            finder = New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogFindMemberAtTable(ggrid, qtr)

            ' The dialog stays above other windows and is centred on its parent when shown.
            finder.TopMost = True
            finder.ShowInTaskbar = False
            finder.StartPosition = FormStartPosition.CenterParent

            finder.Focus()

            ' ShowDialog blocks until the user closes the dialog; the form is then closed and
            ' disposed.
            finder.ShowDialog()

            finder.Close()

            If Not finder Is Nothing Then
                finder.Dispose()
            End If

        Catch e As Exception
            ' Any failure is passed to GarroTix.Orion.Utility.E instead of reaching the caller.
            GarroTix.Orion.Utility.E(e)
        End Try

    End Sub

    ''' <summary>
    ''' Removes from ss every entry whose first three fields (hierarchy, member unique name,
    ''' caption) equal those of myMDXcommand, ignoring case. An ss without "||", such as an empty
    ''' string, is returned unchanged. The new entry, and any stored entry whose first field matches
    ''' it, must have at least three fields or an IndexOutOfRangeException is raised.
    ''' </summary>
    Private Overloads Function CheckAndRemoveSameRow(myMDXcommand As String, ss As String) As String
        Dim buildString As String = ""
        If ss.Contains("||") Then
            Dim td As String() = Split(ss, "||||")
            Dim tm As String() = Split(myMDXcommand, "||")
            Dim ts As String = ""
            If td.Length > 0 Then
                For i As Integer = 0 To td.Length - 1
                    ts = td(i)
                    If Not String.IsNullOrEmpty(ts) Then
                        ' A piece made of "||" alone carries no fields and is dropped.
                        If ts = "||" Then
                            td(i) = ""
                        Else
                            ' A leading "||" comes from a run of six pipes. For example,
                            ' "a||||||b" split on "||||" gives "a" and "||b", and the extra pipes
                            ' are stripped before the fields are compared.
                            If ts.StartsWith("||") Then
                                ts = ts.Substring(2, ts.Length - 2)
                                td(i) = ts
                            End If
                            Dim d As String() = Split(ts, "||")
                            If d.Length > 0 Then
                                If d(0).ToUpper() = tm(0).ToUpper() Then
                                    If d(1).ToUpper() = tm(1).ToUpper() Then
                                        If d(2).ToUpper() = tm(2).ToUpper() Then
                                            td(i) = ""
                                        End If
                                    End If
                                End If

                            End If
                        End If
                    End If
                Next
            End If
            ' The pieces left are joined again, each preceded by "||||"; emptied pieces are
            ' skipped.
            For Each s As String In td
                If s <> "" Then
                    buildString &= "||||" & s
                End If
            Next

            ' Drops the leading separator, so the pieces "E1" and "E2" give "E1||||E2". When every
            ' piece was removed, the string stays empty.
            If buildString.Length > 4 Then
                buildString = buildString.Substring(4, buildString.Length - 4)
            End If

            ss = buildString
        End If
        Return ss
    End Function

    ''' <summary>
    ''' When the mini graph is active, collects every measure's Display that is not Nothing and
    ''' passes the list to SetMiniGraph with False.
    ''' </summary>
    Private Sub IfMiniGraphActive()
        If Me.MiniGraph.Active Then
            Dim waebList As List(Of GarroTix.MiniGraph.IMiniGraphConfiguration) = New List(Of GarroTix.MiniGraph.IMiniGraphConfiguration)
            For Each qmd As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryStaticResult.QueryMeasures
                If Not qmd.Display Is Nothing Then
                    waebList.Add(qmd.Display)
                End If
            Next
            SetMiniGraph(waebList, False)
        End If
    End Sub
    ''' <summary>
    ''' MeasuresRow is -1 when there is no measures row, so 0 or more counts as present.
    ''' </summary>
    Public ReadOnly Property HasMeasuresRows() As Boolean
        Get
            Return (MeasuresRow > -1)
        End Get
    End Property
    ''' <summary>
    ''' Reads the UserData object of the grid cell at row and col and returns its property named
    ''' prop, as supplied by GarroTix.Utility.Poly.GetPropertyValue.
    ''' </summary>
    Public Function GetUserDataProperty(Of T)(row As Integer, col As Integer, prop As String) As T

        Return GarroTix.Utility.Poly.GetPropertyValue(Me.GridQueryControl.GetUserData(row, col), prop)

    End Function
#End Region

End Class
End Namespace
