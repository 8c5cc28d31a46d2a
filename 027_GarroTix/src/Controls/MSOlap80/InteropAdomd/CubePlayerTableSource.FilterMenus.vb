' Builds the Filters submenu of the cube player's table popup from the filter (slicer) axis of the
' current query result. PrepareFilterMenues runs PrepareAddFilterMenus and then
' PrepareRemoveFilterMenus. Only when either of them yields items does it attach menuTableFilters,
' holding the add, remove and replace children, to PopupMenu after a separator. The remove list
' depends on the server type: Analysis Services servers get one item per slicer member that
' differs from its hierarchy's default member, while ESSBASE gets user-defined filters grouped by
' dimension and checked against the WHERE clause. The replace list is then copied from the
' finished remove list. All methods share QueryTableResult, mvarCurrentCube and the menu fields,
' and the menu fields are cleared and refilled on each call.
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.Math

Imports C1.Win.C1FlexGrid
Imports C1.Win.C1Chart
Imports C1.C1Preview
Imports C1.Win.C1FlexGridPrintable

Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.CubeMgrPlayer


Imports GarroTix.Common.Tooltips
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.CellSetContext.ClusterCellSet
Imports GarroTix.Fusion.UILogic.SlicerLens
Imports GarroTix.Strings


Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements IQueryGridSyle


    ''' <summary>
    ''' 2005 extrafilters : Each Dimension valued filters
    ''' </summary>
    Private Function GetFilterMembers2005() As QueryTableFilters
        ' The guards return an empty collection rather than Nothing when there is no result, cube,
        ' cell set, filter axis or dimension, so callers can read Count without a null check.
        Dim lstGroupMainFilters As New QueryTableFilters
        If QueryTableResult Is Nothing Then
            Return lstGroupMainFilters
        End If

        If mvarCurrentCube Is Nothing Then
            Return lstGroupMainFilters
        End If

        If (QueryTableResult.CellSet Is Nothing) Then
            Return lstGroupMainFilters
        End If

        If (QueryTableResult.CellSet.FilterAxis Is Nothing) Then
            Return lstGroupMainFilters
        End If


        If (mvarCurrentCube.Dimensions Is Nothing) Then
            Return lstGroupMainFilters
        End If

        If mvarCurrentCube.Dimensions.Count <= 0 Then
            Return lstGroupMainFilters
        End If


        Dim strName As String
        Dim cpLevels As New CPStrings

        Dim extraFilter As QueryTableFilter
        Dim objLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

        ' Each filter-axis member is resolved to a cube level through its level unique name, and
        ' members whose level the cube does not resolve are passed over. Any exception during the
        ' walk is swallowed.
        Try
            For Each pos As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                For Each tuple As Microsoft.AnalysisServices.AdomdClient.Member In pos.Members
                    objLevel = Nothing

                    objLevel = mvarCurrentCube.LevelFromUniqueName(tuple.LevelName)

                    If Not objLevel Is Nothing Then
                        extraFilter = New QueryTableFilter(tuple.UniqueName, tuple.Caption, objLevel)
                        strName = ""
                        strName = objLevel.Heirarchy.DefaultMember
                    End If
                Next
            Next
        Catch ex As Exception
        End Try

        Return lstGroupMainFilters
    End Function

    Private Sub PrepareRemoveFilterMenus()
        ' Both submenus are emptied first so repeated calls do not pile up items. Every early exit
        ' below therefore leaves them empty, which makes PrepareFilterMenues leave out the remove
        ' and replace entries.
        menuRemoveFilter.DropDownItems.Clear()
        menuReplaceFilter.DropDownItems.Clear()

        menuReplaceFilter.Text = My.Resources.CubePlayerLocalization.ELEMENT_REPLACE_FILTER

        If QueryTableResult Is Nothing Then
            Exit Sub
        End If

        If mvarCurrentCube Is Nothing Then
            Exit Sub
        End If

        If (QueryTableResult.CellSet Is Nothing) Then
            Exit Sub
        End If


        If (mvarCurrentCube.Dimensions Is Nothing) Then
            Exit Sub
        End If

        If mvarCurrentCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If


        ' Remove items are built only when the query has a non-empty WHERE clause. Otherwise both
        ' the remove and replace lists stay empty.
        If QueryTableResult.WhereClause <> "" Then
            Select Case mvarCurrentCube.ServerType
                Case OlapServerType.MSOLAPServer_2000,
                    OlapServerType.MSOLAPServer_2005,
                    OlapServerType.MSOLAPServer_2008,
                    OlapServerType.MSOLAPServer_2012
                    Dim objLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level
                    Dim strHier As String
                    Try
                        If Not (QueryTableResult.CellSet.FilterAxis Is Nothing) Then
                            For Each pos As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                                For Each tuple As Microsoft.AnalysisServices.AdomdClient.Member In pos.Members
                                    objLevel = Nothing
                                    objLevel = mvarCurrentCube.LevelFromUniqueName(tuple.LevelName)
                                    If Not objLevel Is Nothing Then
                                        strHier = ""
                                        strHier = objLevel.Heirarchy.DefaultMember
                                        ' A member equal to its hierarchy's default member is not
                                        ' offered for removal, and a hierarchy with an empty
                                        ' default member gets no item at all. For example, with
                                        ' default [Region].[All] and slicer member
                                        ' [Region].[North], only [Region].[North] becomes an item.
                                        If strHier <> "" Then
                                            If Not (tuple.UniqueName.Equals(strHier)) Then
                                                ' The wrapped member is marked as belonging to the
                                                ' filter axis and stored in the item's Tag, which is
                                                ' where OnRemoveFilterClicked finds it.
                                                Dim queryTableParserMember As QueryTableParserMember = New QueryTableParserMember(tuple, objLevel)
                                                queryTableParserMember.Caption = tuple.Caption
                                                queryTableParserMember.TableAxisIndex = TableAxisIndexEnum.IndexFilter

                                                Dim removeMenuItem As System.Windows.Forms.ToolStripMenuItem
                                                ' Measure levels take image 30 of ImageList16Olap
                                                ' and other levels take image 33. The replace items
                                                ' later reuse whichever image was chosen here.
                                                If objLevel.IsMeasureLevel Then
                                                    removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(queryTableParserMember.Caption, ImageList16Olap.Images(30), New EventHandler(AddressOf OnRemoveFilterClicked))
                                                    removeMenuItem.Tag = queryTableParserMember
                                                Else
                                                    removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(queryTableParserMember.Caption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnRemoveFilterClicked))
                                                    removeMenuItem.Tag = queryTableParserMember
                                                End If
                                                menuRemoveFilter.DropDownItems.Add(removeMenuItem)
                                            End If
                                        End If
                                    End If
                                Next
                            Next
                        End If

                    Catch ex As Exception
                    End Try


                Case OlapServerType.ESSBASE
                    Dim lstGroupMainFilters As New QueryTableFilters
                    Dim cpLevels As New CPStrings

                    Dim strhier As String
                    Dim extraFilter As QueryTableFilter
                    Dim objLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level

                    Try
                        For Each pos As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                            For Each tuple As Microsoft.AnalysisServices.AdomdClient.Member In pos.Members
                                objLevel = Nothing

                                objLevel = mvarCurrentCube.LevelFromUniqueName(tuple.LevelName)

                                If Not objLevel Is Nothing Then
                                    ' Each resolved member becomes a QueryTableFilter, marked
                                    ' user-defined only when it differs from a non-empty default
                                    ' member. Only user-defined filters are collected, with their
                                    ' dimension unique name added to cpLevels.
                                    extraFilter = New QueryTableFilter(tuple.UniqueName, tuple.Caption, objLevel)
                                    strhier = ""
                                    strhier = objLevel.Heirarchy.DefaultMember
                                    If strhier <> "" Then
                                        If Not (tuple.UniqueName.Equals(strhier)) Then
                                            extraFilter.IsUserDefined = True
                                        End If
                                    End If
                                    If extraFilter.IsUserDefined Then
                                        cpLevels.Add(extraFilter.Dimension.UniqueName)
                                        lstGroupMainFilters.Add(extraFilter, True)
                                    End If
                                End If
                            Next
                        Next

                        ' Items are produced per collected dimension name by fetching that
                        ' dimension's filters from the collected list.
                        If cpLevels.Count > 0 AndAlso lstGroupMainFilters.Count > 0 Then
                            For i As Integer = 0 To cpLevels.Count - 1
                                Dim itemsDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableFilters = lstGroupMainFilters.GetItemsByDimension(cpLevels(i))
                                ' With two or more filters on one dimension, the filters are
                                ' looked up again by dimension and each member key, giving at most
                                ' one item per key. An item is kept only if the WHERE clause text
                                ' contains the first match's unique name. For example, keys k1 and
                                ' k2 give up to two items. A dimension with a single filter gets
                                ' its item without the WHERE clause check.
                                If itemsDimension.Count > 0 AndAlso _
                                    itemsDimension.Count > 1 Then
                                    Dim myNodeFiltersBySameDimension2 As New QueryTableFilters
                                    Dim cpValues As New CPStrings
                                    For z As Integer = 0 To itemsDimension.Count - 1
                                        cpValues.Add(itemsDimension(z).MemberKey)
                                    Next
                                    If cpValues.Count > 0 Then
                                        For X As Integer = 0 To cpValues.Count - 1
                                            myNodeFiltersBySameDimension2 = itemsDimension.GetItemsByDimension(cpLevels(i), cpValues(X))
                                            If myNodeFiltersBySameDimension2.Count > 0 Then
                                                If QueryTableResult.WhereClause.Contains(myNodeFiltersBySameDimension2.Item(0).UniqueName) Then
                                                    Dim removeMenuItem As System.Windows.Forms.ToolStripMenuItem = Nothing
                                                    If myNodeFiltersBySameDimension2(0).Level.IsMeasureLevel Then
                                                        removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(myNodeFiltersBySameDimension2(0).Caption, ImageList16Olap.Images(30), New EventHandler(AddressOf OnRemoveFilter2005Clicked))
                                                        ' The Tag holds the whole QueryTableFilters group
                                                        ' for OnRemoveFilter2005Clicked. The ESSBASE replace
                                                        ' copy below only accepts items whose Tag has
                                                        ' exactly this type.
                                                        removeMenuItem.Tag = myNodeFiltersBySameDimension2
                                                    Else
                                                        removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(myNodeFiltersBySameDimension2(0).Caption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnRemoveFilter2005Clicked))
                                                        removeMenuItem.Tag = myNodeFiltersBySameDimension2
                                                    End If
                                                    If Not removeMenuItem Is Nothing Then
                                                        menuRemoveFilter.DropDownItems.Add(removeMenuItem)
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                ElseIf itemsDimension.Count = 1 Then
                                    Dim removeMenuItem As System.Windows.Forms.ToolStripMenuItem = Nothing
                                    If itemsDimension(0).Level.IsMeasureLevel Then
                                        removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(itemsDimension(0).Caption, ImageList16Olap.Images(30), New EventHandler(AddressOf OnRemoveFilter2005Clicked))
                                        removeMenuItem.Tag = itemsDimension
                                    Else
                                        removeMenuItem = New System.Windows.Forms.ToolStripMenuItem(itemsDimension(0).Caption, ImageList16Olap.Images(33), New EventHandler(AddressOf OnRemoveFilter2005Clicked))
                                        removeMenuItem.Tag = itemsDimension
                                    End If
                                    If Not removeMenuItem Is Nothing Then
                                        menuRemoveFilter.DropDownItems.Add(removeMenuItem)
                                    End If
                                End If
                            Next
                        End If

                    Catch ex As Exception
                    End Try

            End Select
        End If


        ' Replace items are derived from the finished remove list, so this step has to run after
        ' the loops above.
        If menuRemoveFilter.DropDownItems.Count > 0 Then
            Select Case mvarCurrentCube.ServerType
                Case OlapServerType.MSOLAPServer_2000,
                OlapServerType.MSOLAPServer_2005,
                OlapServerType.MSOLAPServer_2008,
                OlapServerType.MSOLAPServer_2012
                    For Each item As System.Windows.Forms.ToolStripItem In menuRemoveFilter.DropDownItems
                        ' GetType() Is matches the exact type, so only plain ToolStripMenuItem
                        ' entries are copied and separators or subclasses are skipped.
                        If Not item.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) Then
                            Continue For
                        End If
                        Dim newitem As New System.Windows.Forms.ToolStripMenuItem(item.Text, item.Image, New EventHandler(AddressOf OnReplaceFilterClicked))
                        ' For Analysis Services servers, the replace item shares the same Tag
                        ' object as its remove item, so both handlers see the same
                        ' QueryTableParserMember.
                        newitem.Tag = item.Tag
                        menuReplaceFilter.DropDownItems.Add(newitem)
                    Next
                Case OlapServerType.ESSBASE
                    For Each item As System.Windows.Forms.ToolStripItem In menuRemoveFilter.DropDownItems
                        ' For ESSBASE, an item is copied only when its Tag is exactly a
                        ' QueryTableFilters collection. The replace item's Tag then receives just
                        ' the group's first filter, not the whole group.
                        If Not item.GetType() Is GetType(System.Windows.Forms.ToolStripMenuItem) OrElse item.Tag Is Nothing OrElse Not item.Tag.GetType() Is GetType(QueryTableFilters) Then
                            Continue For
                        End If
                        Dim newitem As System.Windows.Forms.ToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem(item.Text, item.Image, New EventHandler(AddressOf OnReplaceFilter2005Clicked))
                        newitem.Tag = DirectCast(item.Tag, QueryTableFilters)(0)
                        menuReplaceFilter.DropDownItems.Add(newitem)
                    Next
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Prepares the filter submenus and shows the popup menu.
    ''' </summary>
    Public Sub PrepareFilterMenues()
        PrepareFilterMenues(True)
    End Sub

    ''' <summary>
    ''' Always returns menuTableFilters, including when neither the add nor the remove list has
    ''' items. In that case it was neither refilled nor added to PopupMenu on this call.
    ''' </summary>
    Public Function PrepareFilterMenues(ByVal show As Boolean) As System.Windows.Forms.ToolStripMenuItem
        Try
            PrepareAddFilterMenus()
            PrepareRemoveFilterMenus()

            Dim member As Microsoft.AnalysisServices.AdomdClient.Member = Nothing
            If menuAddFilter.DropDownItems.Count > 0 OrElse menuRemoveFilter.DropDownItems.Count > 0 Then

                ' The children are cleared before being re-added so add, remove and replace each
                ' appear once. The separator and the submenu are appended after whatever PopupMenu
                ' already holds.
                menuTableFilters.DropDownItems.Clear()

                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator)
                PopupMenu.Items.Add(menuTableFilters)

                If menuAddFilter.DropDownItems.Count > 0 Then
                    menuTableFilters.DropDownItems.Add(menuAddFilter)
                    ' member is never assigned and stays Nothing, so these assignments reset any
                    ' Tag left on the submenus by other code.
                    menuAddFilter.Tag = member
                End If

                If menuRemoveFilter.DropDownItems.Count > 0 Then
                    menuTableFilters.DropDownItems.Add(menuRemoveFilter)
                    menuRemoveFilter.Tag = member
                    ' Replace is added only together with Remove, because its items are copied
                    ' from the remove list.
                    menuTableFilters.DropDownItems.Add(menuReplaceFilter)
                    menuReplaceFilter.Tag = member
                End If

                If show Then
                    PopupMenu.Show()
                End If

            End If
        Catch ex As Exception
        End Try

        ' With show False the caller puts the submenu in its own menu (a title header's popup). Mono's
        ' Add leaves an item in the menu that held it, which then still draws it, so it leaves this one
        ' first, as .NET's Add takes it out.
        If Not show Then PopupMenu.Items.Remove(menuTableFilters)
        Return menuTableFilters
    End Function

End Class

End Namespace
