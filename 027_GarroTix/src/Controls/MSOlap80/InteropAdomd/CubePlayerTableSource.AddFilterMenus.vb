' Builds the drop-down of the Add Filter menu from the current cube, offering only the dimensions
' and hierarchies that the current query does not already use. PrepareAddFilterMenus first gets
' the in-use dimension and hierarchy names from QueryTableResult.GetDimensions. It then adds to
' them the hierarchies fixed by non-default members on the cellset's filter axis. Next it walks
' every dimension of mvarCurrentCube. A dimension without true hierarchies becomes a single
' clickable item, while one with true hierarchies becomes a parent node listing its unused
' hierarchies, grouped by display folder on XMLA servers. Each clickable item created here routes
' to OnAddFilterClicked and carries the chosen dimension or hierarchy in its Tag.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports System.Windows.Forms
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Common
Imports GarroTix.MiniGraph
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DashBoard
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Tooltips
Imports C1.Win.C1FlexGrid
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Adomd2000
Namespace Controls.MSOlap80.InteropAdomd

Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

#Region "Menu Related Functions"

    Private Sub PrepareAddFilterMenus()
        Dim bSuccess As Boolean = True
        ' The menu is cleared before the guard returns below, so a missing query result, cube,
        ' cellset or dimension list leaves the menu empty rather than keeping entries built for an
        ' earlier query.
        menuAddFilter.DropDownItems.Clear()
        Dim iCount As Integer
        Dim iInnerCount As Integer
        If QueryTableResult Is Nothing Then Return
        If mvarCurrentCube Is Nothing Then Return
        If QueryTableResult.CellSet Is Nothing Then Return
        If mvarCurrentCube.Dimensions Is Nothing Then Return
        If mvarCurrentCube.Dimensions.Count <= 0 Then Return
        Dim oAvailableFilters As QueryContext.QueryStrings = Nothing
        Dim oAvailableHierFilters As QueryContext.QueryStrings = Nothing
        ' GetDimensions fills both lists with the unique names the query already uses. The loops
        ' below compare each entry's Value and treat the two lists as paired by index.
        QueryTableResult.GetDimensions(oAvailableFilters, oAvailableHierFilters)
        ' A slicer member counts as in use only when it differs from its hierarchy's default
        ' member. Any exception while reading the filter axis is swallowed, so the menu is still
        ' built from the lists GetDimensions returned.
        If QueryTableResult.WhereClause <> "" Then
            Try
                If Not QueryTableResult.CellSet.FilterAxis Is Nothing Then
                    For Each oMemberPos As Microsoft.AnalysisServices.AdomdClient.Position In QueryTableResult.CellSet.FilterAxis.Positions
                        For Each oMember As Microsoft.AnalysisServices.AdomdClient.Member In oMemberPos.Members
                            Dim iLev As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing
                            ' The member's LevelName is resolved against the cube, and a member
                            ' whose level the cube cannot resolve is skipped.
                            iLev = mvarCurrentCube.LevelFromUniqueName(oMember.LevelName)
                            If Not iLev Is Nothing Then
                                Dim sDefMemb As String = ""
                                sDefMemb = iLev.Heirarchy.DefaultMember
                                ' A hierarchy with an empty DefaultMember is skipped here, so its
                                ' slicer members never mark it as used.
                                If sDefMemb <> "" Then
                                    If Not oMember.UniqueName.Equals(sDefMemb) Then
                                        ' The dimension and hierarchy entries are added together,
                                        ' one each, which keeps the two lists aligned by index for
                                        ' the pairing test further down. Both QueryString
                                        ' arguments carry the same unique name, and the later
                                        ' loops compare against Value.
                                        Dim [sDim] As New QueryContext.QueryString(iLev.Dimension.UniqueName, iLev.Dimension.UniqueName)
                                        Dim sHier As New QueryContext.QueryString(iLev.Heirarchy.UniqueName, iLev.Heirarchy.UniqueName)
                                        oAvailableFilters.Add([sDim], True)
                                        oAvailableHierFilters.Add(sHier, True)
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception

            End Try
        End If
        ' Each dimension yields at most one top-level entry. That is either a clickable item for a
        ' dimension without true hierarchies, or a parent node for one with them. A dimension
        ' judged fully in use yields nothing.
        For Each oDim As Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In mvarCurrentCube.Dimensions
            If oDim.ServerType = OlapServerType.Xmla Then
                If Not oDim.HierarchyGroups Is Nothing Then
                End If
            End If
            ' bExists is only consulted in the branch for dimensions without true hierarchies,
            ' where the dimension is matched by unique name against the in-use dimension list.
            Dim bExists As Boolean = False
            If oDim.HasTrueHierarchies = False Then
                If Not oAvailableFilters Is Nothing Then
                    If oAvailableFilters.Count > 0 Then
                        For Each oString As QueryContext.QueryString In oAvailableFilters
                            If oDim.UniqueName.Equals(oString.Value) Then
                                bExists = True
                                Exit For
                            End If
                        Next
                    End If
                End If
                ' Virtual and ordinary dimensions differ only in icon. The text starts as Name and
                ' is replaced by Caption only when Caption is non-empty and differs from Name, and
                ' every node below follows the same rule. The Tag holds the Dimension for
                ' OnAddFilterClicked.
                If bExists = False Then
                    If oDim.IsVirtual = True Then
                        Dim oItem As New ToolStripMenuItem(oDim.Name, ImageList16Olap.Images.Item(CubeImageEnum.GenericVirtual), AddressOf OnAddFilterClicked)
                        If oDim.Caption = "" OrElse oDim.Caption.Equals(oDim.Name) Then ' If the simple explicit caption is not given then 
                        Else
                            oItem.Text = oDim.Caption
                        End If
                        oItem.Tag = oDim
                        menuAddFilter.DropDownItems.Add(oItem)
                    Else
                        Dim oItem As New ToolStripMenuItem(oDim.Name, ImageList16Olap.Images.Item(CubeImageEnum.GenericDimension), AddressOf OnAddFilterClicked)
                        If oDim.Caption = "" OrElse oDim.Caption.Equals(oDim.Name) Then ' If the simple explicit caption is not given then 
                        Else
                            oItem.Text = oDim.Caption
                        End If
                        oItem.Tag = oDim
                        menuAddFilter.DropDownItems.Add(oItem)
                    End If
                End If
            Else
                ' bSuccess is set to True at the start and never changed, so this branch runs for
                ' every dimension with true hierarchies.
                If bSuccess = True Then
                    iCount = 0
                    ' iCount counts matches between this dimension's hierarchies and the in-use
                    ' hierarchy list, and each matching list entry adds one.
                    For Each oHier As Heirarchy In oDim.Heirarchies
                        If Not oAvailableHierFilters Is Nothing Then
                            If oAvailableHierFilters.Count > 0 Then
                                For iInnerCount = 0 To oAvailableHierFilters.Count - 1
                                    If oHier.UniqueName.Equals(oAvailableHierFilters(iInnerCount).Value) Then
                                        ' A match also requires the dimension to agree. When a
                                        ' dimension entry exists at the same index, it is compared
                                        ' directly. Otherwise the dimension name is derived from
                                        ' the hierarchy's unique name by
                                        ' GetDimensionNameFromUniqueName.
                                        If iInnerCount <= oAvailableFilters.Count - 1 Then
                                            If oHier.Dimension.UniqueName.Equals(oAvailableFilters(iInnerCount).Value) Then
                                                iCount = iCount + 1
                                            End If
                                        Else
                                            If oHier.Dimension.UniqueName.Equals(GetDimensionNameFromUniqueName(oAvailableHierFilters(iInnerCount).Value)) Then
                                                iCount = iCount + 1
                                            End If
                                        End If
                                    End If
                                Next iInnerCount
                            End If
                        End If
                    Next
                    ' Take a dimension with three hierarchies, one of them in use: iCount = 1, and
                    ' 3 > 1, so the node is added and lists the other two. With all three in use,
                    ' iCount = 3 and the dimension is left out. With none in use, iCount = 0 and
                    ' AddFilterHierarchies fills the node.
                    If oDim.Heirarchies.Count > iCount Then
                        Dim oDimNode As ToolStripMenuItem
                        ' The parent node is created without a click handler, so only its children
                        ' add filters. Its Tag still holds the Dimension.
                        If oDim.IsVirtual = True Then
                            oDimNode = New ToolStripMenuItem(oDim.Name, ImageList16Olap.Images.Item(CubeImageEnum.GenericVirtual))
                            If oDim.Caption = "" OrElse oDim.Caption.Equals(oDim.Name) Then ' If the simple explicit caption is not given then 
                            Else
                                oDimNode.Text = oDim.Caption
                            End If
                            oDimNode.Tag = oDim
                        Else
                            oDimNode = New ToolStripMenuItem(oDim.Name, ImageList16Olap.Images.Item(CubeImageEnum.GenericDimension))
                            If oDim.Caption = "" OrElse oDim.Caption.Equals(oDim.Name) Then ' If the simple explicit caption is not given then 
                            Else
                                oDimNode.Text = oDim.Caption
                            End If
                            oDimNode.Tag = oDim
                        End If
                        menuAddFilter.DropDownItems.Add(oDimNode)

                        ' When some hierarchies are in use, only the unused ones are listed, and
                        ' each is built here rather than by AddFilterHierarchies.
                        If iCount > 0 Then
                            For Each oHier As Heirarchy In oDim.Heirarchies
                                If Not oAvailableHierFilters Is Nothing Then
                                    If oAvailableHierFilters.Count > 0 Then
                                        ' bCanAdd is reset for each hierarchy and cleared if its
                                        ' unique name appears anywhere in the in-use hierarchy
                                        ' list. Unlike the count above, this test does not check
                                        ' the dimension.
                                        Dim bCanAdd As Boolean = True
                                        For iInnerCount = 0 To oAvailableHierFilters.Count - 1
                                            If oHier.UniqueName.Equals(oAvailableHierFilters(iInnerCount).Value) Then
                                                bCanAdd = False
                                            End If
                                        Next iInnerCount
                                        If bCanAdd = True Then
                                            ' On XMLA servers the icon follows HierarchyOrigin,
                                            ' and a hierarchy that belongs to a HierarchyGroup
                                            ' goes under a folder node. On other server types
                                            ' every unused hierarchy is added directly under the
                                            ' dimension node.
                                            If oDim.ServerType = OlapServerType.Xmla Then
                                                If oHier.HierarchyGroup Is Nothing Then
                                                    ' Only the Attribute, FullHierarchy and TimeRelated
                                                    ' origins produce an item, so a hierarchy with any
                                                    ' other origin is left out of the menu.
                                                    Select Case oHier.HierarchyOrigin
                                                        Case HierarchyOriginEnum.Attribute
                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.AttributeHierarchy), AddressOf OnAddFilterClicked)
                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                            Else
                                                                oSubHierNode.Text = oHier.Caption
                                                            End If
                                                            oSubHierNode.Tag = oHier
                                                            oDimNode.DropDownItems.Add(oSubHierNode)
                                                        Case HierarchyOriginEnum.FullHierarchy
                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.Hierarchy), AddressOf OnAddFilterClicked)
                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                            Else
                                                                oSubHierNode.Text = oHier.Caption
                                                            End If
                                                            oSubHierNode.Tag = oHier
                                                            oDimNode.DropDownItems.Add(oSubHierNode)
                                                        Case HierarchyOriginEnum.TimeRelated
                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.DateHierarchy), AddressOf OnAddFilterClicked)
                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                            Else
                                                                oSubHierNode.Text = oHier.Caption
                                                            End If
                                                            oSubHierNode.Tag = oHier
                                                            oDimNode.DropDownItems.Add(oSubHierNode)
                                                    End Select
                                                Else
                                                    Dim oDimGroup As HierarchyGroup = Nothing
                                                    Dim bDimGroupExists As Boolean = False
                                                    Dim oFolderNode As ToolStripMenuItem = Nothing
                                                    If Not oDim.HierarchyGroups Is Nothing Then
                                                        If oDim.HierarchyGroups.Count > 0 Then
                                                            ' The group is looked up by the hierarchy's
                                                            ' DisplayFolder. If the dimension has no groups or
                                                            ' none matches that folder, no item is added for
                                                            ' this hierarchy.
                                                            oDimGroup = oDim.HierarchyGroups.Item(oHier.DisplayFolder)
                                                            If Not oDimGroup Is Nothing Then
                                                                If oDimNode.DropDownItems.Count > 0 Then
                                                                    ' An existing folder node is recognised by a
                                                                    ' HierarchyGroup Tag with the same name. Hierarchies
                                                                    ' that share a display folder are therefore
                                                                    ' collected under one node instead of each creating
                                                                    ' its own.
                                                                    For Each oFolderNode In oDimNode.DropDownItems
                                                                        If Not oFolderNode.Tag Is Nothing AndAlso oFolderNode.Tag.GetType Is GetType(HierarchyGroup) Then
                                                                            If CType(oFolderNode.Tag, HierarchyGroup).Name.Equals(oHier.DisplayFolder) Then
                                                                                bDimGroupExists = True
                                                                                Exit For
                                                                            End If
                                                                        End If
                                                                    Next
                                                                Else
                                                                    bDimGroupExists = False
                                                                End If
                                                                ' When no folder matched, oFolderNode is replaced by
                                                                ' a new node tagged with the group. The hierarchy
                                                                ' below therefore never lands under an item left
                                                                ' over from the search loop.
                                                                If bDimGroupExists = False Then
                                                                    oFolderNode = New ToolStripMenuItem(oDimGroup.Name, ImageList16Olap.Images.Item(CubeImageEnum.HomeFolder))
                                                                    oFolderNode.Tag = oDimGroup
                                                                    oDimNode.DropDownItems.Add(oFolderNode)
                                                                End If
                                                                ' oFolderNode is either the reused folder or the one
                                                                ' just created. The hierarchy item is nested under
                                                                ' it using the same origin-to-icon mapping as the
                                                                ' ungrouped case.
                                                                If Not oFolderNode Is Nothing Then
                                                                    Select Case oHier.HierarchyOrigin
                                                                        Case HierarchyOriginEnum.Attribute
                                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.AttributeHierarchy), AddressOf OnAddFilterClicked)
                                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                                            Else
                                                                                oSubHierNode.Text = oHier.Caption
                                                                            End If
                                                                            oSubHierNode.Tag = oHier
                                                                            oFolderNode.DropDownItems.Add(oSubHierNode)
                                                                        Case HierarchyOriginEnum.FullHierarchy
                                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.Hierarchy), AddressOf OnAddFilterClicked)
                                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                                            Else
                                                                                oSubHierNode.Text = oHier.Caption
                                                                            End If
                                                                            oSubHierNode.Tag = oHier
                                                                            oFolderNode.DropDownItems.Add(oSubHierNode)
                                                                        Case HierarchyOriginEnum.TimeRelated
                                                                            Dim oSubHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.DateHierarchy), AddressOf OnAddFilterClicked)
                                                                            If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                                            Else
                                                                                oSubHierNode.Text = oHier.Caption
                                                                            End If
                                                                            oSubHierNode.Tag = oHier
                                                                            oFolderNode.DropDownItems.Add(oSubHierNode)
                                                                    End Select
                                                                End If
                                                            End If
                                                        End If
                                                    End If


                                                End If
                                            Else
                                                ' Hierarchies from non-XMLA servers are listed
                                                ' without folders, with the level icon, and tagged
                                                ' with the Heirarchy object for OnAddFilterClicked.
                                                Dim oHierNode As New ToolStripMenuItem(oHier.Name, ImageList16Olap.Images.Item(CubeImageEnum.Level), AddressOf OnAddFilterClicked)
                                                If oHier.Caption = "" OrElse oHier.Caption.Equals(oHier.Name) Then ' If the simple explicit caption is not given then 
                                                Else
                                                    oHierNode.Text = oHier.Caption
                                                End If
                                                oHierNode.Tag = oHier

                                                oDimNode.DropDownItems.Add(oHierNode)
                                            End If

                                        End If
                                    End If
                                End If

                            Next
                        Else
                            ' No hierarchy of this dimension is in use, so filling the node's
                            ' children is left to AddFilterHierarchies.
                            AddFilterHierarchies(oDimNode)
                        End If
                    End If
                End If


            End If
        Next
    End Sub

#End Region

End Class

End Namespace
