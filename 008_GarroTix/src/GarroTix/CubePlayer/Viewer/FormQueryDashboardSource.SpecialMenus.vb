' Builds the set-operation entries of the paste-special menu: once a dashboard panel has been
' copied, the user can combine that panel's query result with the current panel's as a union,
' intersection or difference. PrepareSpecialMenus reads the copied panel from mvarMenuCopy.Tag and
' the destination from CurrentPanelSource. It pulls column and row dimensions and where clauses
' from the current result, then searches MainPanelGroup for the copied panel's data source on the
' same cube. CheckUnionMenus, CheckIntersectMenus and CheckDifferenceMenus decide which items stay
' enabled. The private helpers assemble "|"-separated MDX token strings: WITH SET definitions,
' Extract calls and a DIMENSION PROPERTIES clause.
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.SmartPanel
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Strings


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
    Implements GarroTix.Utility.Documents.ISavableDocument

#Region "Special Menu Handling (Slice And Dice)"


    ''' <summary>
    ''' Any failed guard or any exception ends the method quietly, because the empty Catch discards
    ''' errors. The three submenus are appended to mvarMenuPasteSpecial only at the very end, so a
    ''' failure before that point leaves the menu without any set-operation entries.
    ''' </summary>
    Protected Overrides Sub PrepareSpecialMenus()
        ' These three lists are filled from the current panel's result and passed to the
        ' Check*Menus helpers, so they describe the destination of the paste.
        Dim MyRowDimensions As New CPStrings
        Dim MyColumnDimensions As New CPStrings
        Dim MyAllWhereClauses As New CPStrings

        ' The guards require a loaded dashboard, a populated panel group and a current panel that
        ' belongs to a group before any cast is attempted.
        Try
            If QueryDashBoard Is Nothing Then Exit Sub
            If QueryDashBoard.QueryDashBoardGroups Is Nothing Then Exit Sub
            If QueryDashBoard.QueryDashBoardGroups.Count <= 0 Then Exit Sub

            If MainPanelGroup Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups Is Nothing Then Exit Sub
            If MainPanelGroup.SmartPanelGroups.Count <= 0 Then Exit Sub

            If CurrentPanelSource Is Nothing Then Exit Sub
            If CurrentPanelSource.QueryDashBoardPanel Is Nothing Then Exit Sub
            If CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup Is Nothing Then Exit Sub

            ' CType throws InvalidCastException if CurrentPanelSource or its results table source
            ' is not of the expected type; the Catch below absorbs that, so such panels simply get
            ' no menu.
            If CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource Is Nothing Then Exit Sub
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult Is Nothing Then Exit Sub
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet Is Nothing Then Exit Sub
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects Is Nothing Then Exit Sub
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count <= 0 Then Exit Sub

            ' The copy menu's Tag must be exactly a QueryDashBoardPanel, because GetType Is
            ' rejects derived types. The panel's names later identify which on-screen panel was
            ' copied.
            If mvarMenuCopy.Tag Is Nothing Then Exit Sub
            If Not mvarMenuCopy.Tag.GetType Is GetType(QueryDashBoardPanel) Then Exit Sub
            ' Axis 0 supplies the column dimensions.
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 0 Then
                CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractColumnDimensions(MyColumnDimensions, True)
            End If

            ' Row dimensions are read only when a second axis exists, so a single-axis query
            ' leaves MyRowDimensions empty.
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.QueryAxisObjects.Count > 1 Then
                CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.ExtractRowDimensions(MyRowDimensions, True)
            End If

            ' Where clauses are extracted only when the query has a non-empty WHERE text; they
            ' feed only the intersect and difference checks.
            If CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.WhereClause <> "" Then

                ExtractWhereClauses(CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyAllWhereClauses)

            End If

            ' Every operation needs at least one column dimension, so a result without any gets no
            ' menu.
            If MyColumnDimensions.Count <= 0 Then Exit Sub

            ' These names identify the copied panel (group name plus panel name); both must be
            ' non-empty to match anything below.
            Dim strPanelGroupName As String = CType(mvarMenuCopy.Tag, QueryDashBoardPanel).ItemName
            Dim strGroupName As String = CType(mvarMenuCopy.Tag, QueryDashBoardPanel).QueryDashBoardGroup.ItemName

            If strPanelGroupName = "" Then Exit Sub
            If strGroupName = "" Then Exit Sub

            ' These are the current panel's names. They are compared with the copied panel's names
            ' to detect a paste onto the same panel.
            Dim strCurrentPanelGroupName As String = CurrentPanelSource.QueryDashBoardPanel.ItemName
            Dim strCurrentGroupName As String = CurrentPanelSource.QueryDashBoardPanel.QueryDashBoardGroup.ItemName

            If strCurrentPanelGroupName = "" Then Exit Sub
            If strCurrentGroupName = "" Then Exit Sub

            ' If the copied panel is the current panel, there is nothing to combine and no menu is
            ' built.
            If strCurrentPanelGroupName.Equals(strPanelGroupName) = True AndAlso
               strCurrentGroupName.Equals(strGroupName) = True Then Exit Sub

            Dim MyFound As Boolean

            Dim TargetPanelSource As CubePlayerDashboardDataSource = Nothing

            Dim pvarSmartPanelGroup As SmartPanelViewer

            ' The loop scans every viewer group to find the data source whose group and panel
            ' names equal the copied panel's and whose cube matches the current one.
            For Each pvarSmartPanelGroup In MainPanelGroup.SmartPanelGroups

                ' The inner Exit For leaves only the panel loop, so this check stops the group
                ' loop once a match is found.
                If TargetPanelSource IsNot Nothing Then Exit For

                strCurrentPanelGroupName = ""
                strCurrentGroupName = ""

                ' A group's name comes from its Tag only when the Tag is exactly a
                ' QueryDashBoardGroup; otherwise the name stays empty and the group is skipped.
                If pvarSmartPanelGroup.Tag IsNot Nothing AndAlso pvarSmartPanelGroup.Tag.GetType Is GetType(QueryDashBoardGroup) Then
                    strCurrentGroupName = CType(pvarSmartPanelGroup.Tag, QueryDashBoardGroup).ItemName
                End If

                ' Groups without panels or without a name are skipped.
                If pvarSmartPanelGroup.SmartPanels.Count > 0 AndAlso strCurrentGroupName <> "" Then
                    Dim pvarSmartPanel As SmartPanel
                    For Each pvarSmartPanel In pvarSmartPanelGroup.SmartPanels
                        strCurrentPanelGroupName = ""

                        ' Only the first control of each panel is examined, and its type must be
                        ' exactly CubePlayerDashboardDataSource.
                        If pvarSmartPanel.Controls.Count > 0 AndAlso pvarSmartPanel.Controls(0).GetType Is GetType(CubePlayerDashboardDataSource) Then
                            Dim QueryDashBoardSource As CubePlayerDashboardDataSource = Nothing

                            QueryDashBoardSource = CType(pvarSmartPanel.Controls(0), CubePlayerDashboardDataSource)

                            If QueryDashBoardSource IsNot Nothing Then
                                ' A candidate qualifies only if it has a panel, a result and a
                                ' cell set, and if IsCubeSame reports that its result and the
                                ' current result share a cube. Set operations between different
                                ' cubes are never offered.
                                If QueryDashBoardSource.QueryDashBoardPanel IsNot Nothing AndAlso CType(QueryDashBoardSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource IsNot Nothing AndAlso CType(CType(QueryDashBoardSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult IsNot Nothing AndAlso CType(CType(QueryDashBoardSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult.CellSet IsNot Nothing AndAlso IsCubeSame(CType(CType(CurrentPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, CType(CType(QueryDashBoardSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult) = True Then
                                    MyFound = True
                                Else
                                    MyFound = False
                                End If
                                If MyFound = True Then

                                    strCurrentPanelGroupName = CType(QueryDashBoardSource.QueryDashBoardPanel, QueryDashBoardPanel).ItemName

                                    ' A name match counts only for candidates that passed the cube
                                    ' test. For example, group "Sales" with panel "Q1" must equal
                                    ' the copied panel's "Sales" and "Q1" exactly, with
                                    ' case-sensitive Equals.
                                    If strCurrentGroupName.Equals(strGroupName) = True AndAlso strCurrentPanelGroupName.Equals(strPanelGroupName) = True Then
                                        TargetPanelSource = QueryDashBoardSource
                                        Exit For
                                    End If
                                End If
                            End If
                        End If
                    Next
                End If
            Next pvarSmartPanelGroup

            ' When the copied panel is no longer on screen, or sits on a different cube, no
            ' set-operation items are added.
            If TargetPanelSource Is Nothing Then Exit Sub

            ' The union, intersect and difference groups each get a parent item plus Columns, Rows
            ' and Both children. The parent icons come from the main form's image list, and the
            ' child icons come from this form's list.
            Dim menuPasteAsUnion = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_UNION)
            menuPasteAsUnion.Image = FormMain.MainForm.ImageList16.Images(183)

            Dim menuUnionOnColumns = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
            menuUnionOnColumns.Image = ImageList16.Images(10)

            Dim menuUnionOnRows = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
            menuUnionOnRows.Image = ImageList16.Images(9)

            Dim menuUnionOnBoth = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
            menuUnionOnBoth.Image = ImageList16.Images(162)

            ' The row and both items are explicitly enabled only when the current result has rows
            ' (and, for both, columns as well).
            If MyRowDimensions.Count > 0 Then
                menuUnionOnRows.Enabled = True
            End If

            If MyColumnDimensions.Count > 0 AndAlso MyRowDimensions.Count > 0 Then
                menuUnionOnBoth.Enabled = True
            End If

            ' CheckUnionMenus compares the copied result against the current dimensions and may
            ' change the Enabled state of the three union items.
            CheckUnionMenus(CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyColumnDimensions, MyRowDimensions, menuUnionOnColumns, menuUnionOnRows, menuUnionOnBoth)

            ' Each surviving item carries the copied panel's QueryTableResult in its Tag, so its
            ' click handler knows which result to combine with the current one.
            If menuUnionOnColumns.Enabled Then
                menuUnionOnColumns.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                AddHandler menuUnionOnColumns.Click, AddressOf OnUnionColumn
                menuPasteAsUnion.DropDownItems.Add(menuUnionOnColumns)
            End If

            If menuUnionOnRows.Enabled Then
                menuUnionOnRows.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                AddHandler menuUnionOnRows.Click, AddressOf OnUnionRow
                menuPasteAsUnion.DropDownItems.Add(menuUnionOnRows)
            End If

            If menuUnionOnBoth.Enabled Then
                menuUnionOnBoth.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                AddHandler menuUnionOnBoth.Click, AddressOf OnUnionBoth
                menuPasteAsUnion.DropDownItems.Add(menuUnionOnBoth)
            End If

            ' The parent is greyed out when none of its children survived the checks.
            menuPasteAsUnion.Enabled = (menuPasteAsUnion.DropDownItems.Count > 0)

            ' The intersect group is built the same way, but its check also receives the where
            ' clauses, so filters on the current query can affect which items survive.
            Dim menuPasteAsIntersect = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_INTERSECT)
            menuPasteAsIntersect.Image = FormMain.MainForm.ImageList16.Images(182)

            Dim menuIntersectOnColumns = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
            menuIntersectOnColumns.Image = ImageList16.Images(10)

            Dim menuIntersectOnRows = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
            menuIntersectOnRows.Image = ImageList16.Images(9)

            Dim menuIntersectOnBoth = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
            menuIntersectOnBoth.Image = ImageList16.Images(162)

            If MyRowDimensions.Count > 0 Then
                menuIntersectOnRows.Enabled = True
            End If

            If MyColumnDimensions.Count > 0 AndAlso MyRowDimensions.Count > 0 Then
                menuIntersectOnBoth.Enabled = True
            End If
            ' CheckIntersectMenus decides the final Enabled state of the intersect items from the
            ' copied result, both dimension lists and the where clauses.
            CheckIntersectMenus(CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyColumnDimensions, MyRowDimensions, MyAllWhereClauses, menuIntersectOnColumns, menuIntersectOnRows, menuIntersectOnBoth)

            If menuIntersectOnColumns.Enabled Then
                menuIntersectOnColumns.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                menuPasteAsIntersect.DropDownItems.Add(menuIntersectOnColumns)
            End If

            If menuIntersectOnRows.Enabled Then
                menuIntersectOnRows.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                menuPasteAsIntersect.DropDownItems.Add(menuIntersectOnRows)
            End If

            menuPasteAsIntersect.Enabled = (menuPasteAsIntersect.DropDownItems.Count > 0)

            ' The difference group mirrors the intersect group: the same inputs, with
            ' CheckDifferenceMenus as the deciding check.
            Dim menuPasteAsDifference = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_AS_DIFFERENCE)
            menuPasteAsDifference.Image = FormMain.MainForm.ImageList16.Images(181)

            Dim menuDifferenceOnColumns = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_COLUMNS)
            menuDifferenceOnColumns.Image = ImageList16.Images(10)

            Dim menuDifferenceOnRows = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMENT_ON_ROWS)
            menuDifferenceOnRows.Image = ImageList16.Images(9)

            Dim menuDifferenceOnBoth = New ToolStripMenuItem(My.Resources.CubePlayerLocalization.ELEMTN_ON_BOTH)
            menuDifferenceOnBoth.Image = ImageList16.Images(162)

            If MyRowDimensions.Count > 0 Then
                menuDifferenceOnRows.Enabled = True
            End If

            If MyColumnDimensions.Count > 0 AndAlso MyRowDimensions.Count > 0 Then
                menuDifferenceOnBoth.Enabled = True
            End If

            ' Here CheckDifferenceMenus may disable any of the three difference items before they
            ' are tagged and added.
            CheckDifferenceMenus(CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult, MyColumnDimensions, MyRowDimensions, MyAllWhereClauses, menuDifferenceOnColumns, menuDifferenceOnRows, menuDifferenceOnBoth)

            If menuDifferenceOnColumns.Enabled Then
                menuDifferenceOnColumns.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                menuPasteAsDifference.DropDownItems.Add(menuDifferenceOnColumns)
            End If

            If menuDifferenceOnRows.Enabled Then
                menuDifferenceOnRows.Tag = CType(CType(TargetPanelSource, CubePlayerMultiResultsDataSource).CubePlayerResultsTableSource, CubePlayerTableSource).QueryTableResult
                menuPasteAsDifference.DropDownItems.Add(menuDifferenceOnRows)
            End If

            menuPasteAsDifference.Enabled = (menuPasteAsDifference.DropDownItems.Count > 0)


            ' A separator goes in first so the three set-operation parents appear as a block after
            ' the existing paste-special entries.
            mvarMenuPasteSpecial.DropDownItems.Add(New ToolStripSeparator)
            mvarMenuPasteSpecial.DropDownItems.Add(menuPasteAsUnion)
            mvarMenuPasteSpecial.DropDownItems.Add(menuPasteAsIntersect)
            mvarMenuPasteSpecial.DropDownItems.Add(menuPasteAsDifference)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Produces a WITH SET definition for one axis together with a set name that does not collide
    ''' with the members already declared in MyWithMdx. Both outputs come back through the ByRef
    ''' parameters, and MyQueryTableResult.QueryWithMembers is refreshed from MyWithMdx as a side
    ''' effect.
    ''' </summary>
    Private Sub PrepareWithSet(ByRef MyQueryTableResult As QueryTableResult,
                                  MyWithMdx As String,
                                  ByRef MyAxis As QueryAxisObject,
                                  MyHeirarchy As String,
                                  ByRef MySetUniqueName As String,
                                  ByRef MySetExpression As String,
                                  MyPrefix As String)


        ' The expression is cleared first because the caller's ByRef string is appended to below.
        MySetExpression = ""

        ' Brackets are removed and dots become underscores so the hierarchy fits inside one
        ' bracketed name: "[Date].[Year]" with prefix "U" gives "[UDate_Year]". MyHeirarchy is
        ' ByVal, so the caller's string is unchanged.
        MyHeirarchy = Replace(MyHeirarchy, "[", "")
        MyHeirarchy = Replace(MyHeirarchy, "]", "")
        MyHeirarchy = Replace(MyHeirarchy, ".", "_")

        MySetUniqueName = "[" & MyPrefix & MyHeirarchy & "]"

        ' Without WITH text there is nothing to collide with, and the base name is used as is.
        If MyWithMdx <> "" Then
            MyQueryTableResult.ExtractWithMembers(MyWithMdx)
            If MyQueryTableResult.QueryWithMembers.Count > 0 Then
                Dim MyCounter As Integer
                ' Counter 0 tests the base name; later passes try "[UDate_Year-1]",
                ' "[UDate_Year-2]" and so on, keeping the first name that QueryWithMembers does
                ' not return. If all 10001 candidates are taken, the last one tried is kept.
                For MyCounter = 0 To 10000
                    If MyCounter > 0 Then
                        MySetUniqueName = "[" & MyPrefix & MyHeirarchy & "-" & MyCounter.ToString & "]"
                    End If
                    If MyQueryTableResult.QueryWithMembers(MySetUniqueName) Is Nothing Then
                        Exit For
                    End If
                Next
            End If
        End If

        ' The result is a token list such as "SET|[UDate_Year]|AS|'|<axis set>|'|", where the axis
        ' set is written without its DIMENSION PROPERTIES.
        MySetExpression &= "SET|"
        MySetExpression &= MySetUniqueName & "|"
        MySetExpression &= "AS|"
        MySetExpression &= "'|" & MyAxis.NoDimensionPropertiesString & "|'|"


    End Sub

    ''' <summary>
    ''' Builds "Extract|(|[UDate_Year]|,|[Date].[Year]|)|", which extracts one hierarchy from a
    ''' named set.
    ''' </summary>
    Private Function GetExtractSetString(ByVal MySetUniqueName As String, ByVal MyHeirarchy As String) As String
        GetExtractSetString = ""
        GetExtractSetString &= "Extract|"
        GetExtractSetString &= "(|"
        GetExtractSetString &= MySetUniqueName & "|"
        GetExtractSetString &= ",|"
        GetExtractSetString &= MyHeirarchy & "|"
        GetExtractSetString &= ")|"
    End Function

    ''' <summary>
    ''' Several hierarchies are joined by bare commas inside a single token. For example,
    ''' {"[A]","[B]"} yields "Extract|(|name|,|[A],[B]|)|", and an empty list leaves an empty token
    ''' between ",|" and ")|".
    ''' </summary>
    Private Function GetExtractSetString(ByVal MySetUniqueName As String, ByRef MyHeirarchies As CPStrings) As String
        Dim MyCounter As Integer
        GetExtractSetString = ""
        Dim MyHeirarchiesString As String = ""
        GetExtractSetString &= "Extract|"
        GetExtractSetString &= "(|"
        GetExtractSetString &= MySetUniqueName & "|"
        GetExtractSetString &= ",|"
        ' The comma is added before each item except the first, so no trailing separator is
        ' produced.
        For MyCounter = 0 To MyHeirarchies.Count - 1
            If MyHeirarchiesString <> "" Then
                MyHeirarchiesString &= ","
            End If
            MyHeirarchiesString &= MyHeirarchies(MyCounter)
        Next
        GetExtractSetString &= MyHeirarchiesString & "|"
        GetExtractSetString &= ")|"
    End Function

    ''' <summary>
    ''' Builds the same token list as GetExtractSetString, but it extracts directly from the axis's
    ''' set expression instead of from a named set.
    ''' </summary>
    Private Function GetExtractString(ByRef MyAxis As QueryAxisObject, ByVal MyHeirarchy As String) As String
        GetExtractString = ""
        GetExtractString &= "Extract|"
        GetExtractString &= "(|"
        GetExtractString &= MyAxis.NoDimensionPropertiesString & "|"
        GetExtractString &= ",|"
        GetExtractString &= MyHeirarchy & "|"
        GetExtractString &= ")|"
    End Function

    ''' <summary>
    ''' This is the multi-hierarchy form over an axis expression; the hierarchies are joined with
    ''' commas just as in the named-set version.
    ''' </summary>
    Private Function GetExtractString(ByRef MyAxis As QueryAxisObject, ByRef MyHeirarchies As CPStrings) As String
        Dim MyCounter As Integer
        GetExtractString = ""
        Dim MyHeirarchiesString As String = ""
        GetExtractString &= "Extract|"
        GetExtractString &= "(|"
        GetExtractString &= MyAxis.NoDimensionPropertiesString & "|"
        GetExtractString &= ",|"
        For MyCounter = 0 To MyHeirarchies.Count - 1
            If MyHeirarchiesString <> "" Then
                MyHeirarchiesString &= ","
            End If
            MyHeirarchiesString &= MyHeirarchies(MyCounter)
        Next
        GetExtractString &= MyHeirarchiesString & "|"
        GetExtractString &= ")|"
    End Function

    ''' <summary>
    ''' Keeps only the dimension properties that belong to the given hierarchies and returns them as
    ''' "DIMENSION PROPERTIES|p1,|p2|". It returns "" when either input is missing or empty, or when
    ''' nothing matches.
    ''' </summary>
    Private Function GetDimensionPropertyClause(ByVal MyDimensionPropertiesString As String, ByRef MyHeirarchies As CPStrings) As String

        Dim MyDimensionPropertiesTokens() As String

        Dim MyDimensionProperties As New CPStrings

        GetDimensionPropertyClause = ""

        Dim MyCounter As Integer

        Dim MyCounter1 As Integer

        Dim MyUsedProperties As New CPStrings

        ' Each early exit returns the empty string, so callers can append the result
        ' unconditionally.
        If MyDimensionPropertiesString Is Nothing Then
            Return GetDimensionPropertyClause
        End If

        If MyDimensionPropertiesString = "" Then
            Return GetDimensionPropertyClause
        End If

        If MyHeirarchies Is Nothing Then
            Return GetDimensionPropertyClause
        End If

        If MyHeirarchies.Count = 0 Then
            Return GetDimensionPropertyClause
        End If

        ' The property list is comma-separated. Each token is trimmed before storing, so "[A].[X],
        ' [B].[Y]" becomes "[A].[X]" and "[B].[Y]".
        MyDimensionPropertiesTokens = MyDimensionPropertiesString.Split(","c)

        If MyDimensionPropertiesTokens Is Nothing Then
            Return GetDimensionPropertyClause
        End If

        If MyDimensionPropertiesTokens.Length <= 0 Then
            Return GetDimensionPropertyClause
        End If

        ' Tokens that are empty before trimming (from ",," or a trailing comma) are dropped.
        For MyCounter = MyDimensionPropertiesTokens.GetLowerBound(0) To MyDimensionPropertiesTokens.GetUpperBound(0)
            If MyDimensionPropertiesTokens(MyCounter) <> "" Then
                MyDimensionProperties.Add(MyDimensionPropertiesTokens(MyCounter).Trim)
            End If
        Next

        If MyDimensionProperties.Count <= 0 Then
            Return GetDimensionPropertyClause
        End If

        ' The hierarchy order drives the outer loop, so the kept properties are grouped in
        ' hierarchy order. A property that starts with two listed hierarchies is added once for
        ' each.
        For MyCounter1 = 0 To MyHeirarchies.Count - 1
            For MyCounter = 0 To MyDimensionProperties.Count - 1
                ' InStr returning 1 means the property text begins with the hierarchy name,
                ' compared case-insensitively. For example, "[date].[year].[key]" matches
                ' hierarchy "[Date].[Year]", but "[Product].[Date]" does not.
                If InStr(MyDimensionProperties(MyCounter), MyHeirarchies(MyCounter1), CompareMethod.Text) = 1 Then
                    MyUsedProperties.Add(MyDimensionProperties(MyCounter))
                End If
            Next
        Next

        If MyUsedProperties.Count <= 0 Then
            Return GetDimensionPropertyClause
        End If

        ' The return value is reset before joining so the separator test below starts from an
        ' empty string.
        GetDimensionPropertyClause = ""

        ' Properties are joined with ",|", which keeps every comma attached to the preceding token
        ' in the "|" list.
        For MyCounter = 0 To MyUsedProperties.Count - 1
            If GetDimensionPropertyClause <> "" Then
                GetDimensionPropertyClause &= ",|"
            End If
            GetDimensionPropertyClause &= MyUsedProperties(MyCounter)
        Next

        ' The keyword is prefixed only when something was kept, so an empty result never yields a
        ' bare "DIMENSION PROPERTIES|".
        If GetDimensionPropertyClause <> "" Then
            GetDimensionPropertyClause = "DIMENSION PROPERTIES|" & GetDimensionPropertyClause & "|"
        End If

    End Function

#End Region


End Class
End Namespace
