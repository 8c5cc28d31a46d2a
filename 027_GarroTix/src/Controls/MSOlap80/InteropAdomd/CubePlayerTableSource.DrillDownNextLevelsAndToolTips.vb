' Builds the drill-down submenus for a grid member and keeps the joined lists of hierarchies and
' multi properties chosen for tooltips. Both PrepareInternalDrillDownNextLevels overloads do the
' same work. Each resolves the member's level through mvarCurrentCube.LevelFromUniqueName, follows
' NextLevel down to the bottom of the hierarchy, and adds one item per level under "(-)", "(+)"
' and "(H)" groups of the menu passed in. Each item is wired to OnMenuInternalDrillDownLevel or
' OnMenuInternalDrillDownNextLevel. The tooltip helpers keep two pieces of state in step: a string
' that joins entries with "||||" and the array made by splitting it. The add and remove helpers
' rewrite the string first and then re-split it, while the _Set methods rebuild only the array
' from a string assigned elsewhere.
Imports System.Windows.Forms

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Controls.MSOlap80.AdomdControlBase

Namespace Controls.MSOlap80.InteropAdomd
    Partial Public Class CubePlayerTableSource
        Inherits CubePlayerBaseSource
        Implements IQueryGridSyle

        'Stores the hierarchies selected for showing in tooltip

        'Stores multiproperties selected to be shown in row header tooltip

        'Stores the multi properties (concatenated) selected for showing in row tooltip

#Region "Modify existing"
        'Parents and children were following old way in Olap2000, so function is modified
        Protected Overridable Sub PrepareInternalDrillDownNextLevels(ByRef MyMember As Microsoft.AnalysisServices.AdomdClient.Member, ByRef MyMenu As ToolStripMenuItem)
            ' Fills MyMenu with up to three groups for an ADOMD client member. Each group is built
            ' only when the member reports children and its level has a next level. A group lists
            ' the next level and every level below it, so a member three levels above the bottom
            ' gets three items per group. Any exception ends the build silently, and groups
            ' already attached stay in the menu.
            Dim CurrentLevel As Level = Nothing
            Dim NewMenu As ToolStripMenuItem
            Dim NewMenu1 As ToolStripMenuItem
            Dim NewSubMenu As ToolStripMenuItem
            ' The Catch below is empty, so a failure anywhere in the three groups is hidden from
            ' the caller and only shows as a shorter menu.
            Try
                If MyMember.ChildCount > 0 Then
                    ' If this lookup yields Nothing, the NextLevel access on the next line throws
                    ' and the empty Catch ends the whole build.
                    CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        ' The header's Tag carries the same prefix as its text. Its icon index is
                        ' fixed, while the level items below take their icon from the level depth.
                        NewMenu = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
                        NewMenu.Tag = "(-)"
                        ' Only the item for the immediate next level depends on the server type.
                        ' Any type not listed in either Case adds no item for that level, but the
                        ' loop below still lists the deeper levels.
                        Select Case CurrentLevel.ServerType
                            Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                                ' For the SQL Server types this item drills the member itself, so
                                ' its Tag is the member and its handler is
                                ' OnMenuInternalDrillDownLevel. A caption "City" with Cardinality
                                ' 250 gives the text "(-) - City ( 250 Members)".
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownLevel)
                                NewSubMenu.Tag = MyMember
                                NewMenu.DropDownItems.Add(NewSubMenu)
                            Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                                ' For the Analysis Services types the Tag is the Level, and
                                ' OnMenuInternalDrillDownNextLevel receives that Level instead of
                                ' the member.
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                        End Select

                        'Assigned it to first level children of next level
                        If CurrentLevel.NextLevel IsNot Nothing = True Then
                            ' Skips past the level the Select already handled; the loop then adds
                            ' one item per remaining level until NextLevel is Nothing. With levels
                            ' Year, Quarter, Month, Day and a member on Year, the Select adds
                            ' Quarter and the loop adds Month and Day.
                            CurrentLevel = CurrentLevel.NextLevel
                            While Not CurrentLevel Is Nothing
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                                If CurrentLevel.NextLevel IsNot Nothing Then
                                    CurrentLevel = CurrentLevel.NextLevel
                                Else
                                    ' Clearing CurrentLevel is what ends the While once the bottom
                                    ' level has been added.
                                    CurrentLevel = Nothing
                                End If
                            End While
                        End If
                        ' The group and its separator are attached only after all their items
                        ' exist, so a failure midway never leaves a half-built "(-)" group in
                        ' MyMenu.
                        MyMenu.DropDownItems.Add(NewMenu)
                        MyMenu.DropDownItems.Add(New ToolStripSeparator)
                    End If
                End If

                ' The "(+)" header is created unconditionally, but it is attached only when the
                ' ChildCount and NextLevel tests below pass.
                NewMenu = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
                NewMenu.Tag = "(+)"
                ' Reset so the checks below start from a fresh lookup rather than the level left
                ' over from the "(-)" group.
                CurrentLevel = Nothing
                If MyMember.ChildCount > 0 Then
                    CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        Select Case CurrentLevel.ServerType
                            Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                                ' In this overload both server-type branches of the "(+)" group
                                ' use OnMenuInternalDrillDownNextLevel with the Level as Tag. Only
                                ' the "(-)" group drills the member directly.
                                NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                            Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                                NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                        End Select

                        'Assigned it to first level children of next level
                        If CurrentLevel.NextLevel IsNot Nothing = True Then
                            CurrentLevel = CurrentLevel.NextLevel
                            While Not CurrentLevel Is Nothing
                                NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                                If CurrentLevel.NextLevel IsNot Nothing Then
                                    CurrentLevel = CurrentLevel.NextLevel
                                Else
                                    CurrentLevel = Nothing
                                End If
                            End While
                        End If
                        ' A separator follows the "(+)" group as it does the "(-)" group, keeping
                        ' the three groups visually apart.
                        MyMenu.DropDownItems.Add(NewMenu)
                        MyMenu.DropDownItems.Add(New ToolStripSeparator)
                    End If
                End If

                ' The "(H)" group repeats the same walk. Being the last group, it gets no trailing
                ' separator.
                NewMenu1 = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
                NewMenu1.Tag = "(H)"
                CurrentLevel = Nothing
                If MyMember.ChildCount > 0 Then
                    CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        Select Case CurrentLevel.ServerType
                            Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                                ' As in the "(+)" group, both server-type branches here carry the
                                ' Level and route to OnMenuInternalDrillDownNextLevel.
                                NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu1.DropDownItems.Add(NewSubMenu)
                            Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                                NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu1.DropDownItems.Add(NewSubMenu)
                        End Select

                        'Assigned it to first level children of next level
                        If CurrentLevel.NextLevel IsNot Nothing = True Then
                            CurrentLevel = CurrentLevel.NextLevel
                            While Not CurrentLevel Is Nothing
                                NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu1.DropDownItems.Add(NewSubMenu)
                                If CurrentLevel.NextLevel IsNot Nothing Then
                                    CurrentLevel = CurrentLevel.NextLevel
                                Else
                                    CurrentLevel = Nothing
                                End If
                            End While
                        End If
                        ' Attached only when the member has children and a next level, like the
                        ' other two groups.
                        MyMenu.DropDownItems.Add(NewMenu1)
                    End If
                End If

            Catch ex As Exception

            End Try

            ' Evaluated outside the Try, so it reflects whatever was attached even after an
            ' exception. A member without children adds nothing here, so the menu is disabled
            ' unless it already held items.
            MyMenu.Enabled = (MyMenu.DropDownItems.Count > 0)
        End Sub

        'Parents and children were following old way in Olap2000, so function is modified
        Protected Overridable Sub PrepareInternalDrillDownNextLevels(ByRef MyMember As QueryTableParserMember, ByRef MyMenu As ToolStripMenuItem)
            ' Same menu build for a QueryTableParserMember. The "(-)" group matches the other
            ' overload. The "(+)" and "(H)" groups skip the ChildCount test, so a member with
            ' ChildCount zero still gets them whenever its level has a next level. For the SQL
            ' Server types those two groups also drill the member itself.
            Dim CurrentLevel As Level = Nothing
            Dim NewMenu As ToolStripMenuItem
            Dim NewMenu1 As ToolStripMenuItem
            Dim NewSubMenu As ToolStripMenuItem
            Try
                If MyMember.ChildCount > 0 Then
                    ' A lookup that yields Nothing makes the next line throw, and the empty Catch
                    ' below then hides the failure.
                    CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        NewMenu = New ToolStripMenuItem("(-) " & My.Resources.CubePlayerLocalization.Z0070_REMOVE_PARENT, ImageList16Olap.Images(33))
                        NewMenu.Tag = "(-)"
                        Select Case CurrentLevel.ServerType
                            Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                                ' The member is the Tag here, so OnMenuInternalDrillDownLevel
                                ' receives the QueryTableParserMember rather than a Level.
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownLevel)
                                NewSubMenu.Tag = MyMember
                                NewMenu.DropDownItems.Add(NewSubMenu)
                            Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                        End Select

                        'Assigned it to first level children of next level
                        If CurrentLevel.NextLevel IsNot Nothing = True Then
                            ' Lists every level below the one chosen by server type. For example,
                            ' with a member on Quarter in Year, Quarter, Month, Day, the Select
                            ' adds Month and this loop adds Day.
                            CurrentLevel = CurrentLevel.NextLevel
                            While Not CurrentLevel Is Nothing
                                NewSubMenu = New ToolStripMenuItem("(-) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                                NewSubMenu.Tag = CurrentLevel
                                NewMenu.DropDownItems.Add(NewSubMenu)
                                If CurrentLevel.NextLevel IsNot Nothing Then
                                    CurrentLevel = CurrentLevel.NextLevel
                                Else
                                    CurrentLevel = Nothing
                                End If
                            End While
                        End If
                        ' Attached together with its separator only after the whole group is
                        ' built.
                        MyMenu.DropDownItems.Add(NewMenu)
                        MyMenu.DropDownItems.Add(New ToolStripSeparator)
                    End If
                End If

                ' The "(+)" header is built here without any check on the member.
                NewMenu = New ToolStripMenuItem("(+) " & My.Resources.CubePlayerLocalization.Z0070_PRESERVE_PARENT, ImageList16Olap.Images(33))
                NewMenu.Tag = "(+)"
                ' No ChildCount check here: only the existence of a next level decides whether the
                ' "(+)" group is added.
                CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If CurrentLevel.NextLevel IsNot Nothing = True Then
                    CurrentLevel = CurrentLevel.NextLevel
                    Select Case CurrentLevel.ServerType
                        Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                            ' Unlike the ADOMD overload, the SQL Server branch of the "(+)" group
                            ' passes the member as Tag to OnMenuInternalDrillDownLevel.
                            NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownLevel)
                            NewSubMenu.Tag = MyMember
                            NewMenu.DropDownItems.Add(NewSubMenu)
                        Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                            ' The Analysis Services branch carries the Level, matching the other
                            ' overload.
                            NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                            NewSubMenu.Tag = CurrentLevel
                            NewMenu.DropDownItems.Add(NewSubMenu)
                    End Select

                    'Assigned it to first level children of next level
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        While Not CurrentLevel Is Nothing
                            NewSubMenu = New ToolStripMenuItem("(+) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                            NewSubMenu.Tag = CurrentLevel
                            NewMenu.DropDownItems.Add(NewSubMenu)
                            If CurrentLevel.NextLevel IsNot Nothing Then
                                CurrentLevel = CurrentLevel.NextLevel
                            Else
                                CurrentLevel = Nothing
                            End If
                        End While
                    End If
                    ' The "(+)" group and its separator are attached only after all its items
                    ' exist.
                    MyMenu.DropDownItems.Add(NewMenu)
                    MyMenu.DropDownItems.Add(New ToolStripSeparator)
                End If

                NewMenu1 = New ToolStripMenuItem("(H) " & My.Resources.CubePlayerLocalization.Z0070_HIERARCHICAL, ImageList16Olap.Images(33))
                NewMenu1.Tag = "(H)"
                ' Looked up again instead of reusing CurrentLevel, because the loop above has left
                ' CurrentLevel at Nothing.
                CurrentLevel = mvarCurrentCube.LevelFromUniqueName(MyMember.LevelName)
                If CurrentLevel.NextLevel IsNot Nothing = True Then
                    CurrentLevel = CurrentLevel.NextLevel
                    Select Case CurrentLevel.ServerType
                        Case OlapServerType.ServerType_SqlServer2000, OlapServerType.ServerType_SqlServer2005, OlapServerType.ServerType_SqlServer2008
                            ' As in the "(+)" group, the SQL Server types drill the member itself,
                            ' so the Tag is the member.
                            NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownLevel)
                            NewSubMenu.Tag = MyMember
                            NewMenu1.DropDownItems.Add(NewSubMenu)
                        Case OlapServerType.ServerType_MicrosoftAnalysisServices, OlapServerType.ServerType_MicrosoftAnalysisServices2008
                            NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                            NewSubMenu.Tag = CurrentLevel
                            NewMenu1.DropDownItems.Add(NewSubMenu)
                    End Select

                    'Assigned it to first level children of next level
                    If CurrentLevel.NextLevel IsNot Nothing = True Then
                        CurrentLevel = CurrentLevel.NextLevel
                        While Not CurrentLevel Is Nothing
                            NewSubMenu = New ToolStripMenuItem("(H) - " & CType(CurrentLevel, BaseOlapElement).Caption & " ( " & CurrentLevel.Cardinality.ToString & " Members)", ImageList16Olap.Images(IconHelper.GetLevelIconIndex(CurrentLevel.Depth)), AddressOf OnMenuInternalDrillDownNextLevel)
                            NewSubMenu.Tag = CurrentLevel
                            NewMenu1.DropDownItems.Add(NewSubMenu)
                            If CurrentLevel.NextLevel IsNot Nothing Then
                                CurrentLevel = CurrentLevel.NextLevel
                            Else
                                CurrentLevel = Nothing
                            End If
                        End While
                    End If
                    ' The last group, attached without a separator.
                    MyMenu.DropDownItems.Add(NewMenu1)
                End If

            Catch ex As Exception

            End Try

            ' Computed after the Try, so the enabled state matches what was attached even when the
            ' build stopped early.
            MyMenu.Enabled = (MyMenu.DropDownItems.Count > 0)
        End Sub

#End Region

        Private Function ToolTipHierarchies_Add(ByVal NewHierarchy As String, ByVal NewMPs As String) As Boolean
            ' Adds NewHierarchy to the tooltip hierarchy list unless the array already holds an
            ' equal string. Returns True when it is added, and False for a duplicate or on any
            ' exception.
            Dim HierarchyExists As Boolean = False
            Try
                ' When the array is Nothing or empty, the list restarts with NewHierarchy alone,
                ' replacing whatever the string held.
                If Not ToolTipHierarchies Is Nothing AndAlso ToolTipHierarchies.Length > 0 Then
                    Dim Hierarchy As String
                    'Searching if hierarchy is already in array
                    For Each Hierarchy In ToolTipHierarchies
                        ' The duplicate check runs against the array, so the array must already
                        ' match ToolTipHierarchiesString.
                        If Hierarchy = NewHierarchy Then
                            HierarchyExists = True
                            Exit For
                        End If
                    Next
                    'If it already exists don't add it else add it
                    If Not HierarchyExists Then
                        ' The string is extended first and the array re-split from it. For
                        ' example, "Sales||||Region" plus "Time" gives "Sales||||Region||||Time"
                        ' and the array {Sales, Region, Time}.
                        ToolTipHierarchiesString &= "||||" & NewHierarchy
                        ToolTipHierarchies = Nothing
                        ToolTipHierarchies = Split(ToolTipHierarchiesString, "||||")
                        Return True
                    Else
                        ' For a duplicate, neither the string nor the array changes.
                        Return False
                    End If
                Else
                    ToolTipHierarchiesString = NewHierarchy
                    ToolTipHierarchies = Nothing
                    ToolTipHierarchies = Split(ToolTipHierarchiesString, "||||")
                    Return True
                End If
            Catch ex As Exception
                ' Any failure reports False, the same result as a duplicate.
                Return False
            End Try
        End Function

        Private Function ToolTipHierarchies_Remove(ByVal NewHierarchy As String) As Boolean
            ' Removes the first entry equal to NewHierarchy and rebuilds the joined string from
            ' the entries that are left. Returns True only when an entry was found and removed.
            Dim NewToolTipHierarchiesString As String = ""
            ' A value of -1 means no match was found, which skips the rebuild.
            Dim RemoveElementIndex As Integer = -1

            ' Works only with two or more entries. With one entry or none, both the string and the
            ' array are cleared and False is returned, whatever NewHierarchy is.
            If Not ToolTipHierarchies Is Nothing AndAlso ToolTipHierarchies.Length > 1 Then
                Try
                    'Search element to be deleted in tooltiphierarchies array
                    For HierarchyIndex As Integer = 0 To ToolTipHierarchies.Length - 1
                        ' Only the first match is taken, so a repeated entry later in the array
                        ' stays in the list.
                        If ToolTipHierarchies(HierarchyIndex) = NewHierarchy Then
                            RemoveElementIndex = HierarchyIndex
                            Exit For
                        End If
                    Next

                    'If hierarchy to be deleted exists
                    If RemoveElementIndex <> -1 Then
                        'Set to "" selected hierarchy
                        ToolTipHierarchies(RemoveElementIndex) = ""
                        ' The rebuild skips the removed index and any empty entry, so the new
                        ' string gets no leading or doubled separator. For example, {Sales,
                        ' Region, Time} minus Region gives "Sales||||Time".
                        NewToolTipHierarchiesString = ""
                        'Concatenate selected hierarchies but no selected hierarchy so it will be removed
                        For HierarchyIndex As Integer = 0 To ToolTipHierarchies.Length - 1
                            If HierarchyIndex <> RemoveElementIndex Then
                                ' Empty entries are compacted away here as a side effect of the
                                ' rebuild.
                                If Not String.IsNullOrEmpty(ToolTipHierarchies(HierarchyIndex)) Then
                                    If NewToolTipHierarchiesString <> "" Then
                                        NewToolTipHierarchiesString &= "||||" & ToolTipHierarchies(HierarchyIndex)
                                    Else
                                        NewToolTipHierarchiesString = ToolTipHierarchies(HierarchyIndex)
                                    End If
                                End If
                            End If
                        Next

                        ' The string is written first and the array re-split from it, so the two
                        ' stay in step.
                        ToolTipHierarchiesString = NewToolTipHierarchiesString
                        ToolTipHierarchies = Nothing
                        ToolTipHierarchies = Split(ToolTipHierarchiesString, "||||")
                        Return True
                    End If
                Catch ex As Exception

                End Try
            Else
                ' Clearing both fields leaves the array at Nothing. A later ToolTipHierarchies_Add
                ' then takes its restart branch.
                ToolTipHierarchiesString = ""
                ToolTipHierarchies = Nothing
            End If
            ' Reached when no match was found and nothing changed, when an exception was
            ' swallowed, or after the clearing branch above.
            Return False
        End Function

        ''' <summary>
        ''' Rebuilds the array from a ToolTipHierarchiesString that was assigned directly, so the
        ''' duplicate check in ToolTipHierarchies_Add sees the same entries.
        ''' </summary>
        Private Sub ToolTipHierarchies_Set()
            Try
                ' A Nothing or empty string leaves the array exactly as it was, so it does not
                ' clear a stale array.
                If Not String.IsNullOrEmpty(ToolTipHierarchiesString) Then
                    ToolTipHierarchies = Nothing
                    ToolTipHierarchies = Split(ToolTipHierarchiesString, "||||")
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds MPselected from MPselectedString. ToolTipMP_Add needs this array to be
        ''' non-Nothing before it is called.
        ''' </summary>
        Private Sub ToolTipMPselected_Set()
            Try
                ' As with ToolTipHierarchies_Set, an empty string leaves MPselected untouched.
                If Not String.IsNullOrEmpty(MPselectedString) Then
                    MPselected = Nothing
                    MPselected = Split(MPselectedString, "||||")
                End If
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' MPselected must not be Nothing when this is called, because the loop below has no
        ''' guard and there is no Try here, so an exception reaches the caller.
        ''' </summary>
        Private Function ToolTipMP_Add(ByVal NewHierarchy As String, ByVal NewMPs As String) As Boolean
            ' Adds NewHierarchy to the multi-property list unless it is already present. Unlike
            ' ToolTipHierarchies_Add, it has no branch for an empty list and always appends with a
            ' leading separator.
            Dim HierarchyExists As Boolean = False
            Dim Hierarchy As String
            'Searching if hierarchy is already in array
            For Each Hierarchy In MPselected
                If Hierarchy = NewHierarchy Then
                    HierarchyExists = True
                    Exit For
                End If
            Next

            If Not HierarchyExists Then
                ' For example, MPselectedString "A||||B" plus "C" gives "A||||B||||C", and
                ' re-splitting yields {A, B, C}.
                MPselectedString &= "||||" & NewHierarchy
                MPselected = Nothing
                MPselected = Split(MPselectedString, "||||")
                Return True
            End If
            ' For a duplicate, the string and the array are left untouched.
            Return False
        End Function
    End Class

End Namespace
