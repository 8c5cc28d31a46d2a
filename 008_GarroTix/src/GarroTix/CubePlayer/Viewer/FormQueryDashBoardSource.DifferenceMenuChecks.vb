' Decides which "difference" menus (columns, rows, both) the dashboard viewer may offer for a
' query result, and fills the columns and rows menus with one entry per hierarchy. It compares the
' hierarchies the result places on each axis with the hierarchies the caller says are current, and
' enables a menu only when the two lists match exactly. For each enabled menu it looks every
' current hierarchy up in the result's selected cube and adds a clickable item whose Tag carries
' the hierarchy or its dimension. The items route to OnDifferenceColumn or OnDifferenceRow. The
' "both" menu follows the other two, and any early exit or exception leaves all three menus
' disabled.
Imports GarroTix.Strings
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace GarroTix.CubePlayer.Viewer

Partial Public Class FormQueryDashboardSource
    Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryDashBoardSource

    ''' <summary>
    ''' The three menus are changed in place, and items are appended to the columns and rows
    ''' drop-downs without first clearing them. The method reaches its normal end only through the
    ''' Return after the "both" menu is set. Every Exit Try lands on the block after End Try, which
    ''' disables all three menus.
    ''' </summary>
    Private Sub CheckDifferenceMenus(ByRef MyQueryTableResult As QueryTableResult, ByVal MyCurrentColumnHeirarchies As CPStrings, ByVal MyCurrentRowHeirarchies As CPStrings, ByVal MyCurrentFilterHeirarchies As CPStrings, ByVal MyColumnsMenu As ToolStripMenuItem, ByVal MyRowsMenu As ToolStripMenuItem, ByVal MyBothMenu As ToolStripMenuItem)

        Dim MyRowIndex As Integer
        Dim MyColumnsExist As Boolean

        Dim MyRows As CPStrings = New CPStrings
        Dim MyColumns As CPStrings = New CPStrings
        Dim MyWhere As CPStrings = New CPStrings

        Try

            ' Start from the disabled state so that any exit path leaves no menu wrongly enabled.
            MyColumnsMenu.Enabled = False
            MyRowsMenu.Enabled = False
            MyBothMenu.Enabled = False

            Dim AllOk As Boolean = True
            MyColumnsExist = True

            ' A result with no axis objects has no columns to compare, so nothing is enabled.
            If MyQueryTableResult.QueryAxisObjects Is Nothing Then
                Exit Try
            End If

            If MyQueryTableResult.QueryAxisObjects.Count <= 0 Then
                Exit Try
            End If

            If MyQueryTableResult.QueryAxisObjects.Count > 0 Then
                ' The first axis is treated as columns. If it yields no dimensions, the method
                ' exits with everything disabled.
                MyQueryTableResult.ExtractColumnDimensions(MyColumns, True)
            End If

            If MyColumns.Count <= 0 Then
                Exit Try
            End If

            ' Rows are read only when a second axis exists. Otherwise MyRows stays empty and the
            ' rows menu cannot be enabled.
            If MyQueryTableResult.QueryAxisObjects.Count > 1 Then
                MyQueryTableResult.ExtractRowDimensions(MyRows, True)
            End If

            ' Fills MyWhere from the result's filter part via the form's ExtractWhereClauses.
            ExtractWhereClauses(MyQueryTableResult, MyWhere)

            ' The result's columns must match the current column hierarchies in count and in
            ' order. For example, extracted [A,B] against current [A,B] enables the menu. [B,A]
            ' disables it at index 0. Current [A] against extracted [A,B] never enables it,
            ' because the counts differ.
            If MyColumns.Count > 0 _
                    AndAlso MyCurrentColumnHeirarchies.Count > 0 _
                    AndAlso MyColumns.Count = MyCurrentColumnHeirarchies.Count Then
                MyColumnsMenu.Enabled = True
                For MyRowIndex = 0 To MyColumns.Count - 1
                    ' Any single mismatch clears the flag, and later matches cannot set it back.
                    If MyColumns(MyRowIndex).Equals(MyCurrentColumnHeirarchies.Item(MyRowIndex)) = False Then
                        MyColumnsMenu.Enabled = False
                    End If
                Next MyRowIndex
            End If

            ' Same positional comparison as for columns, applied to the row hierarchies.
            If MyRows.Count > 0 _
                    AndAlso MyCurrentRowHeirarchies.Count > 0 _
                    AndAlso MyRows.Count = MyCurrentRowHeirarchies.Count Then
                MyRowsMenu.Enabled = True
                For MyRowIndex = 0 To MyRows.Count - 1
                    If MyRows(MyRowIndex).Equals(MyCurrentRowHeirarchies.Item(MyRowIndex)) = False Then
                        MyRowsMenu.Enabled = False
                    End If
                Next MyRowIndex
            End If

            ' Builds one drop-down item per current column hierarchy, in the order of
            ' MyCurrentColumnHeirarchies.
            If MyColumnsMenu.Enabled Then

                For MyRowIndex = 0 To MyCurrentColumnHeirarchies.Count - 1

                    Dim MyHeirarchy As Heirarchy = Nothing
                    Dim MyDifference As ToolStripMenuItem = Nothing

                    ' Resolves the unique-name string to a hierarchy object of the result's
                    ' selected cube.
                    MyHeirarchy = MyQueryTableResult.SelectedCube.HeirarchyFromUniqueName(MyCurrentColumnHeirarchies.Item(MyRowIndex))

                    ' An unknown hierarchy or one without a dimension aborts the whole build.
                    ' Items added for earlier hierarchies remain in the drop-down, but the menus
                    ' end disabled.
                    If MyHeirarchy Is Nothing Then
                        Exit Try
                    End If

                    If MyHeirarchy.Dimension Is Nothing Then
                        Exit Try
                    End If

                    ' A hierarchy whose unique name differs from its dimension's is listed as
                    ' "Dimension.Hierarchy" with the hierarchy in Tag. One that shares the
                    ' dimension's unique name is listed by dimension name alone, with the
                    ' dimension in Tag.
                    If MyHeirarchy.UniqueName <> MyHeirarchy.Dimension.UniqueName Then

                        ' On servers of type Mssql2005 the icon depends on HierarchyOrigin. Every
                        ' other server type uses a single icon.
                        If MyHeirarchy.ServerType = OlapServerType.Mssql2005 Then
                            Select Case MyHeirarchy.HierarchyOrigin
                                Case HierarchyOriginEnum.Derived
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(48), AddressOf Me.OnDifferenceColumn)
                                    MyDifference.Tag = MyHeirarchy
                                Case HierarchyOriginEnum.Natural
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(47), AddressOf Me.OnDifferenceColumn)
                                    MyDifference.Tag = MyHeirarchy

                                Case HierarchyOriginEnum.User
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(46), AddressOf Me.OnDifferenceColumn)
                                    MyDifference.Tag = MyHeirarchy
                                ' Origins other than Derived, Natural and User get the same icon
                                ' as User.
                                Case Else
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(46), AddressOf Me.OnDifferenceColumn)
                                    MyDifference.Tag = MyHeirarchy
                            End Select
                        Else
                            MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(11), AddressOf Me.OnDifferenceColumn)
                            MyDifference.Tag = MyHeirarchy
                        End If
                    Else

                        ' Select Case True takes the first flag that is set. A dimension that is
                        ' both standard and time therefore gets the standard icon.
                        Select Case True

                            Case MyHeirarchy.Dimension.IsStandardDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(6), AddressOf Me.OnDifferenceColumn)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            Case MyHeirarchy.Dimension.IsTimeDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(9), AddressOf Me.OnDifferenceColumn)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            Case MyHeirarchy.Dimension.IsMeasureDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(10), AddressOf Me.OnDifferenceColumn)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            ' Dimensions with none of the three flags share the standard-dimension
                            ' icon.
                            Case Else
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(6), AddressOf Me.OnDifferenceColumn)
                                MyDifference.Tag = MyHeirarchy.Dimension
                        End Select
                    End If

                    ' Every branch above assigns MyDifference, so this check only guards the Add
                    ' call.
                    If MyDifference IsNot Nothing Then
                        MyColumnsMenu.DropDownItems.Add(MyDifference)
                    End If
                Next MyRowIndex
            End If

            ' Mirrors the column build for rows, wiring items to OnDifferenceRow instead of
            ' OnDifferenceColumn.
            If MyRowsMenu.Enabled Then
                For MyRowIndex = 0 To MyCurrentRowHeirarchies.Count - 1

                    Dim MyHeirarchy As Heirarchy = Nothing
                    Dim MyDifference As ToolStripMenuItem = Nothing

                    MyHeirarchy = MyQueryTableResult.SelectedCube.HeirarchyFromUniqueName(MyCurrentRowHeirarchies.Item(MyRowIndex))

                    ' As for columns, a failed lookup here exits with all menus disabled, after
                    ' any column and row items have already been added.
                    If MyHeirarchy Is Nothing Then
                        Exit Try
                    End If

                    If MyHeirarchy.Dimension Is Nothing Then
                        Exit Try
                    End If

                    ' The same naming, Tag and icon rules as for columns decide each row item.
                    If MyHeirarchy.UniqueName <> MyHeirarchy.Dimension.UniqueName Then

                        If MyHeirarchy.ServerType = OlapServerType.Mssql2005 Then
                            Select Case MyHeirarchy.HierarchyOrigin
                                Case HierarchyOriginEnum.Derived
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(48), AddressOf Me.OnDifferenceRow)
                                    MyDifference.Tag = MyHeirarchy
                                Case HierarchyOriginEnum.Natural
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(47), AddressOf Me.OnDifferenceRow)
                                    MyDifference.Tag = MyHeirarchy

                                Case HierarchyOriginEnum.User
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(46), AddressOf Me.OnDifferenceRow)
                                    MyDifference.Tag = MyHeirarchy
                                Case Else
                                    MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(46), AddressOf Me.OnDifferenceRow)
                                    MyDifference.Tag = MyHeirarchy
                            End Select
                        Else
                            MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name + "." + MyHeirarchy.Name, ImageList16Olap.Images(11), AddressOf Me.OnDifferenceRow)
                            MyDifference.Tag = MyHeirarchy
                        End If
                    Else

                        ' First matching dimension flag wins, exactly as in the column branch.
                        Select Case True

                            Case MyHeirarchy.Dimension.IsStandardDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(6), AddressOf Me.OnDifferenceRow)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            Case MyHeirarchy.Dimension.IsTimeDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(9), AddressOf Me.OnDifferenceRow)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            Case MyHeirarchy.Dimension.IsMeasureDimension
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(10), AddressOf Me.OnDifferenceRow)
                                MyDifference.Tag = MyHeirarchy.Dimension
                            Case Else
                                MyDifference = New ToolStripMenuItem(MyHeirarchy.Dimension.Name, ImageList16Olap.Images(6), AddressOf Me.OnDifferenceRow)
                                MyDifference.Tag = MyHeirarchy.Dimension
                        End Select
                    End If

                    If MyDifference IsNot Nothing Then
                        MyRowsMenu.DropDownItems.Add(MyDifference)
                    End If
                Next MyRowIndex
            End If

            ' "Both" is offered only when the columns and rows checks each passed.
            MyBothMenu.Enabled = MyColumnsMenu.Enabled AndAlso MyRowsMenu.Enabled
            ' Returning here skips the disabling block below, which exists for the Exit Try paths.
            Return
        Catch ex As Exception
            ' Any exception while extracting, comparing or building items leaves every menu
            ' disabled.
            MyColumnsMenu.Enabled = False
            MyRowsMenu.Enabled = False
            MyBothMenu.Enabled = False
        End Try

        ' Reached after any Exit Try or a caught exception, never after the Return.
        MyColumnsMenu.Enabled = False
        MyRowsMenu.Enabled = False
        MyBothMenu.Enabled = False

    End Sub

End Class

End Namespace
