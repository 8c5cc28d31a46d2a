' Enables or disables the column, row and combined intersect menus of the dashboard source form.
' It checks whether a query result's column and row dimensions hold exactly the hierarchies
' currently on columns and rows, in the same order. When an axis matches, its menu gets one
' drop-down entry per current hierarchy, with a label and icon chosen by the hierarchy's kind and
' a Tag holding the hierarchy or its dimension, wired to OnIntersectColumn or OnIntersectRow. The
' combined menu is enabled only when both axis menus are. Any path that does not finish the whole
' check, including errors and unresolvable hierarchies, leaves all three menus disabled.
Imports GarroTix.Forms.MSOlap80.InteropAdomd
Imports QueryContext = GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports Adomd = GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Utility.ErrorInfo.ErrorIndicator


Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryDashboardSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource
        Implements GarroTix.Utility.Documents.ISavableDocument

#Region "Intersect"
        ''' <summary>
        ''' The outcome lives only in the three menus' Enabled state and in the entries added to the
        ''' column and row menus. They are switched on only along the path that ends in Exit Sub, so
        ''' every early exit falls through to the closing lines that disable them.
        ''' </summary>
        Private Sub CheckIntersectMenus(ByRef MyQueryTableResult As QueryContext.QueryTableResult, _
                                        ByVal MyCurrentColumnHeirarchies As GarroTix.Strings.CPStrings, _
                                        ByVal MyCurrentRowHeirarchies As GarroTix.Strings.CPStrings, _
                                        ByVal MyCurrentFilterHeirarchies As GarroTix.Strings.CPStrings, _
                                        ByVal MyColumnsMenu As ToolStripMenuItem, _
                                        ByVal MyRowsMenu As ToolStripMenuItem, _
                                        ByVal MyBothMenu As ToolStripMenuItem)
            Dim i As Integer
            Dim ColumnsDimsNx As New GarroTix.Strings.CPStrings
            Dim SameQuery As Boolean
            Dim WhereDimsEx As New GarroTix.Strings.CPStrings
            Dim RowDimsNx As New GarroTix.Strings.CPStrings
            Dim HasWhere As Boolean
            Try
                ' Start with everything disabled so that a result with no axes, no column
                ' dimensions, or a failure never leaves a menu enabled from an earlier call.
                MyColumnsMenu.Enabled = False
                MyRowsMenu.Enabled = False
                MyBothMenu.Enabled = False
                HasWhere = True
                SameQuery = True
                ' Column dimensions need at least one axis object and row dimensions need at least
                ' two. A result with no axis objects skips all the work and ends with every menu
                ' disabled.
                If (Not (MyQueryTableResult.QueryAxisObjects Is Nothing)) AndAlso (MyQueryTableResult.QueryAxisObjects.Count > 0) Then
                    If MyQueryTableResult.QueryAxisObjects.Count > 0 Then
                        MyQueryTableResult.ExtractColumnDimensions(ColumnsDimsNx, True)
                    End If
                    ' With no column dimensions there is nothing to intersect, so control drops to
                    ' the closing lines and all menus stay disabled, even if row dimensions exist.
                    If ColumnsDimsNx.Count > 0 Then
                        If MyQueryTableResult.QueryAxisObjects.Count > 1 Then
                            ' With a single axis RowDimsNx stays empty, so the row menu can never
                            ' be enabled below.
                            MyQueryTableResult.ExtractRowDimensions(RowDimsNx, True)
                        End If

                        ExtractWhereClauses(MyQueryTableResult, WhereDimsEx)

                        ' Both lists must be non-empty and of equal length, and every position
                        ' must pass Equals, so the same hierarchies in another order still fail.
                        ' Example: query columns [Time],[Product] against current [Time],[Product]
                        ' enable the menu; against [Product],[Time] it is disabled; against [Time]
                        ' alone the counts 2 and 1 differ, so it is never enabled.
                        If (ColumnsDimsNx.Count > 0) AndAlso (MyCurrentColumnHeirarchies.Count > 0) AndAlso (ColumnsDimsNx.Count = MyCurrentColumnHeirarchies.Count) Then
                            MyColumnsMenu.Enabled = True
                            For i = 0 To ColumnsDimsNx.Count - 1
                                ' A mismatch clears the flag but the loop runs to the end; once
                                ' false, nothing sets it back.
                                If Not ColumnsDimsNx(i).Equals(MyCurrentColumnHeirarchies(i)) Then
                                    MyColumnsMenu.Enabled = False
                                End If
                            Next
                        End If

                        ' The same positional rule as for columns, applied to the row dimensions.
                        If (RowDimsNx.Count > 0) AndAlso (MyCurrentRowHeirarchies.Count > 0) AndAlso (RowDimsNx.Count = MyCurrentRowHeirarchies.Count) Then
                            MyRowsMenu.Enabled = True
                            For i = 0 To RowDimsNx.Count - 1
                                If Not RowDimsNx(i).Equals(MyCurrentRowHeirarchies(i)) Then
                                    MyRowsMenu.Enabled = False
                                End If
                            Next
                        End If

                        If MyColumnsMenu.Enabled Then
                            ' Entries come from the current column hierarchies, which after the
                            ' check above match the query's column dimensions position by
                            ' position.
                            For i = 0 To MyCurrentColumnHeirarchies.Count - 1
                                Dim CurrentHeirarchy As Adomd.Heirarchy = Nothing
                                Dim item As ToolStripMenuItem = Nothing
                                ' Each unique name is looked up in the result's selected cube to
                                ' get the hierarchy object and its dimension.
                                CurrentHeirarchy = MyQueryTableResult.SelectedCube.HeirarchyFromUniqueName(MyCurrentColumnHeirarchies(i))
                                ' Exit Try bypasses Exit Sub and reaches the closing lines, so one
                                ' unresolvable hierarchy, or one without a dimension, disables all
                                ' three menus.
                                If CurrentHeirarchy Is Nothing Then Exit Try
                                If CurrentHeirarchy.Dimension Is Nothing Then Exit Try
                                ' A hierarchy whose unique name differs from its dimension's is
                                ' listed as Dimension.Hierarchy and tagged with the hierarchy. One
                                ' that shares its dimension's unique name is listed by the
                                ' dimension name alone and tagged with the dimension, so the Tag's
                                ' type depends on this branch.
                                If CurrentHeirarchy.UniqueName <> CurrentHeirarchy.Dimension.UniqueName Then
                                    ' On SSAS servers the image follows the hierarchy's origin,
                                    ' with USER_DEFINED and any unlisted origin sharing one image;
                                    ' every non-SSAS server gets a single fixed image.
                                    If CurrentHeirarchy.ServerType = Adomd.OlapServerType.SSAS Then
                                        Select Case CurrentHeirarchy.HierarchyOrigin
                                            Case Adomd.HierarchyOriginEnum.FULLY_EXPANDED_LEVEL_HIERARCHY
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(48), New EventHandler(AddressOf OnIntersectColumn))
                                                item.Tag = CurrentHeirarchy
                                            Case Adomd.HierarchyOriginEnum.MULTILEVEL_HIERARCHY
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(47), New EventHandler(AddressOf OnIntersectColumn))
                                                item.Tag = CurrentHeirarchy
                                            Case Adomd.HierarchyOriginEnum.USER_DEFINED
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(46), New EventHandler(AddressOf OnIntersectColumn))
                                                item.Tag = CurrentHeirarchy
                                            Case Else
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(46), New EventHandler(AddressOf OnIntersectColumn))
                                                item.Tag = CurrentHeirarchy
                                        End Select
                                    Else
                                        item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(11), New EventHandler(AddressOf OnIntersectColumn))
                                        item.Tag = CurrentHeirarchy
                                    End If
                                Else
                                    ' Select Case True takes the first property that is True, so a
                                    ' dimension flagged as both standard and time gets the
                                    ' standard image. Standard and unmatched dimensions share one
                                    ' image.
                                    Select Case True
                                        Case CurrentHeirarchy.Dimension.IsStandardDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(6), New EventHandler(AddressOf OnIntersectColumn))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case CurrentHeirarchy.Dimension.IsTimeDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(9), New EventHandler(AddressOf OnIntersectColumn))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case CurrentHeirarchy.Dimension.IsMeasureDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(10), New EventHandler(AddressOf OnIntersectColumn))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case Else
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(6), New EventHandler(AddressOf OnIntersectColumn))
                                            item.Tag = CurrentHeirarchy.Dimension
                                    End Select
                                End If
                                ' Every branch above assigns item, so this test only keeps a
                                ' Nothing entry out of the menu.
                                If Not item Is Nothing Then
                                    MyColumnsMenu.DropDownItems.Add(item)
                                End If
                            Next
                        End If

                        If MyRowsMenu.Enabled Then
                            ' Mirrors the column loop, using OnIntersectRow as the click handler
                            ' and the row menu as the target. The same Exit Try rule disables all
                            ' menus when a row hierarchy cannot be resolved.
                            For i = 0 To MyCurrentRowHeirarchies.Count - 1
                                Dim CurrentHeirarchy As Adomd.Heirarchy = Nothing
                                Dim item As ToolStripMenuItem = Nothing
                                CurrentHeirarchy = MyQueryTableResult.SelectedCube.HeirarchyFromUniqueName(MyCurrentRowHeirarchies(i))
                                If CurrentHeirarchy Is Nothing Then Exit Try
                                If CurrentHeirarchy.Dimension Is Nothing Then Exit Try
                                If CurrentHeirarchy.UniqueName <> CurrentHeirarchy.Dimension.UniqueName Then
                                    If CurrentHeirarchy.ServerType = Adomd.OlapServerType.SSAS Then
                                        Select Case CurrentHeirarchy.HierarchyOrigin
                                            Case Adomd.HierarchyOriginEnum.FULLY_EXPANDED_LEVEL_HIERARCHY
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(48), New EventHandler(AddressOf OnIntersectRow))
                                                item.Tag = CurrentHeirarchy
                                            Case Adomd.HierarchyOriginEnum.MULTILEVEL_HIERARCHY
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(47), New EventHandler(AddressOf OnIntersectRow))
                                                item.Tag = CurrentHeirarchy
                                            Case Adomd.HierarchyOriginEnum.USER_DEFINED
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(46), New EventHandler(AddressOf OnIntersectRow))
                                                item.Tag = CurrentHeirarchy
                                            Case Else
                                                item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(46), New EventHandler(AddressOf OnIntersectRow))
                                                item.Tag = CurrentHeirarchy
                                        End Select
                                    Else
                                        item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name & "." & CurrentHeirarchy.Name, ImageList16Olap.Images(11), New EventHandler(AddressOf OnIntersectRow))
                                        item.Tag = CurrentHeirarchy
                                    End If
                                Else
                                    Select Case True
                                        Case CurrentHeirarchy.Dimension.IsStandardDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(6), New EventHandler(AddressOf OnIntersectRow))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case CurrentHeirarchy.Dimension.IsTimeDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(9), New EventHandler(AddressOf OnIntersectRow))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case CurrentHeirarchy.Dimension.IsMeasureDimension
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(10), New EventHandler(AddressOf OnIntersectRow))
                                            item.Tag = CurrentHeirarchy.Dimension
                                        Case Else
                                            item = New ToolStripMenuItem(CurrentHeirarchy.Dimension.Name, ImageList16Olap.Images(6), New EventHandler(AddressOf OnIntersectRow))
                                            item.Tag = CurrentHeirarchy.Dimension
                                    End Select
                                End If
                                If Not item Is Nothing Then
                                    MyRowsMenu.DropDownItems.Add(item)
                                End If
                            Next
                        End If

                        ' Example: matching columns and matching rows enable Both. Matching
                        ' columns from a result with only one axis leave Rows, and therefore Both,
                        ' disabled.
                        MyBothMenu.Enabled = MyColumnsMenu.Enabled AndAlso MyRowsMenu.Enabled
                        ' Returning here is the only way any menu stays enabled; every other path
                        ' reaches the disabling lines below.
                        Exit Sub
                    End If
                End If
            Catch ex As Exception
                ' Any exception while extracting, comparing or building entries turns all three
                ' menus off. Execution then continues past End Try into the lines that do the same
                ' again.
                MyColumnsMenu.Enabled = False
                MyRowsMenu.Enabled = False
                MyBothMenu.Enabled = False
            End Try
            ' Reached after a result without axis objects or column dimensions, after Exit Try, or
            ' after an exception.
            MyColumnsMenu.Enabled = False
            MyRowsMenu.Enabled = False
            MyBothMenu.Enabled = False
        End Sub
#End Region

    End Class

End Namespace
