' Builds the add-dimension drop-down menus of the cube player from the current cube's dimensions,
' offering only dimensions and hierarchies that the query does not already use. PrepareLevelMenus
' clears a parent menu and adds one item per eligible dimension, each tagged with its Dimension
' and wired to OnMenuAddDimensionAddHierarchy. When such an item is clicked, that handler clears
' the item's children, fills them with hierarchies, display-folder groups or levels, and then
' shows PopupMenu again. Both methods read QueryTableResult's DimensionsStrings and
' HierarchiesStrings as index-aligned lists of what the query holds, and both need mvarCurrentCube
' and a CellSet. DisposeDropDownItems releases the old items and their images before each rebuild.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Runtime
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.SourceDimension
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.ExpressionTree
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext


Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Click handler for the dimension items made by PrepareLevelMenus; the clicked item itself
    ''' becomes the parent of the hierarchy or level items built here.
    ''' </summary>
    Private Sub OnMenuAddDimensionAddHierarchy(ByVal MySender As Object, ByVal e As EventArgs)
        ' Any sender other than a ToolStripMenuItem is ignored, because the sender is later used
        ' as the menu to fill.
        If (TypeOf MySender Is System.Windows.Forms.ToolStripMenuItem) Then

        Else
            Exit Sub
        End If

        Dim MyMenu As System.Windows.Forms.ToolStripMenuItem = MySender
        ' The item's Tag must hold a Server.Dimension; without one the handler cannot tell which
        ' dimension to expand, so it returns.
        If MyMenu.Tag Is Nothing Then
            Exit Sub
        Else
            If Not TypeOf MyMenu.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension Then
                Exit Sub
            End If
        End If
        Dim MyDimension As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension = MyMenu.Tag
        ' Old children are disposed before any other check, so repeated clicks never stack
        ' duplicate entries, even when the method then returns early.
        DisposeDropDownItems(MyMenu)

        If Me.QueryTableResult Is Nothing Then
            Exit Sub
        End If
        ' Set to False before the cube and cell-set checks, so it stays False even if one of those
        ' checks ends the method.
        Me.QueryTableResult.ClearedAfterExecution = False
        If Me.mvarCurrentCube Is Nothing Then
            Exit Sub
        End If
        If Me.QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If

        Dim MyAddDimensionMenu As System.Windows.Forms.ToolStripMenuItem = MyMenu

        If Me.mvarCurrentCube.Dimensions Is Nothing Then
            Exit Sub
        End If
        If Me.mvarCurrentCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If
        Dim DimensionsStrings As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings = Nothing
        Dim HierarchiesStrings As QueryStrings = Nothing

        ' Both lists are read from the current query result; entry i of HierarchiesStrings is
        ' paired with entry i of DimensionsStrings in the counting below.
        DimensionsStrings = Me.QueryTableResult.DimensionsStrings
        HierarchiesStrings = Me.QueryTableResult.HierarchiesStrings
        ' Records whether there is anything to compare against; with no hierarchy strings, no
        ' hierarchy counts as already used.
        Dim HasHierachiesArray As Boolean
        If Not HierarchiesStrings Is Nothing AndAlso HierarchiesStrings.Count > 0 Then
            HasHierachiesArray = True
        Else
            HasHierachiesArray = False
        End If
        ' Looks up the cube's copy of the clicked dimension by UniqueName, not by reference. Only
        ' the first match is used, because the Exit For at the end of the loop body runs after it.
        For Each MyDim As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In Me.mvarCurrentCube.Dimensions
            Dim DimAlreadyInArray As Boolean = False
            If MyDim.UniqueName <> MyDimension.UniqueName Then
                Continue For
            End If

            ' A dimension without true hierarchies gets its levels directly under the clicked
            ' item, but only if its UniqueName is not already one of the query's dimension
            ' strings.
            If Not MyDim.HasTrueHierarchies Then
                If Not DimensionsStrings Is Nothing AndAlso DimensionsStrings.Count > 0 Then
                    For Each Qstrings As QueryString In DimensionsStrings
                        If MyDim.UniqueName.Equals(Qstrings.Value) Then
                            DimAlreadyInArray = True
                            Exit For
                        End If
                    Next
                End If
                If Not DimAlreadyInArray Then
                    AddLevels(MyAddDimensionMenu)
                End If
            Else
                ' Counts how many of this dimension's hierarchies the query already holds. Both
                ' the hierarchy name and the owning dimension must match.
                Dim NrHierarchiesAlready As Integer = 0
                If HasHierachiesArray Then
                    For Each Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDim.Heirarchies
                        For i As Integer = 0 To HierarchiesStrings.Count - 1
                            If Hierarchy.UniqueName.Equals(HierarchiesStrings(i).Value) Then
                                ' When a dimension string exists at the same index, it must equal
                                ' the hierarchy's dimension. Example: hierarchies [H1, H2, H3]
                                ' with dimensions [D1, D2] and a match at i = 2: index 2 is past
                                ' the last dimension entry, so the else branch applies.
                                If i <= DimensionsStrings.Count - 1 Then
                                    If Hierarchy.Dimension.UniqueName.Equals(DimensionsStrings(i).Value) Then
                                        NrHierarchiesAlready += 1
                                    End If
                                Else
                                    ' With no paired dimension entry, the dimension name is taken
                                    ' from the hierarchy unique name through
                                    ' GetDimensionNameFromUniqueName.
                                    If Hierarchy.Dimension.UniqueName.Equals(GetDimensionNameFromUniqueName(HierarchiesStrings(i).Value)) Then
                                        NrHierarchiesAlready += 1
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
                ' The submenu is built only if at least one hierarchy is still unused. Example: 4
                ' hierarchies with 1 already in the query gives 4 > 1, so the menu is built; 2 of
                ' 2 gives nothing.
                If MyDim.Heirarchies.Count > NrHierarchiesAlready Then


                    Dim ImagePos As Integer = 0
                    If MyDim.IsVirtual Then
                        ImagePos = 8
                    Else
                        ImagePos = 6
                    End If
                    ' When some hierarchies are in use, each remaining one is added here one by
                    ' one. When none are in use, the whole set is handed to AddHierarchies below.
                    If NrHierarchiesAlready > 0 Then
                        ' Works as a budget of matches still to find. Once it reaches zero, the
                        ' remaining hierarchies are listed without scanning the strings again.
                        Dim NrHierAlreadyLeft As Integer = NrHierarchiesAlready
                        If HasHierachiesArray Then

                            For Each Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDim.Heirarchies
                                ' Despite its name, True here means the hierarchy was not found in
                                ' the query strings, so it should be offered.
                                Dim HierIsInArray As Boolean = True
                                If NrHierAlreadyLeft > 0 Then
                                    For i As Integer = 0 To HierarchiesStrings.Count - 1
                                        If Hierarchy.UniqueName.Equals(HierarchiesStrings(i).Value) Then
                                            HierIsInArray = False
                                            NrHierAlreadyLeft = NrHierAlreadyLeft - 1
                                            ' The jump leaves the inner scan at the first matching
                                            ' string, so each used hierarchy takes exactly one
                                            ' unit off the budget.
                                            GoTo NextHier
                                        End If
                                    Next
                                End If
NextHier:
                                If HierIsInArray Then
                                    ' For any server type other than the four Essbase kinds,
                                    ' hierarchies are shown by origin and grouped by display
                                    ' folder. Essbase dimensions take the flat branch further
                                    ' down.
                                    If Not (MyDim.ServerType = OlapServerType.Essbase OrElse MyDim.ServerType = OlapServerType.ESSBASE_PROVIDER OrElse MyDim.ServerType = OlapServerType.ESSBASE7 OrElse MyDim.ServerType = OlapServerType.ESSBASE71) Then
                                        ' A hierarchy outside any group goes straight under the
                                        ' dimension item.
                                        If Hierarchy.HierarchyGroup Is Nothing Then


                                            Dim ImagePos2 As Integer = 0
                                            ' The icon depends on the hierarchy origin. An origin
                                            ' outside these three cases leaves index 0.
                                            Select Case Hierarchy.HierarchyOrigin
                                                Case HierarchyOriginEnum.USER_DEFINED
                                                    ImagePos2 = 48
                                                Case HierarchyOriginEnum.USER_DERIVED
                                                    ImagePos2 = 47
                                                Case HierarchyOriginEnum.ATTRIBUTE_HIERARCHY
                                                    ImagePos2 = 46
                                            End Select
                                            Dim MyMenu2 As New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(ImagePos2))
                                            ' The caption replaces the name only when it is
                                            ' non-empty and differs from it. In VB a Nothing
                                            ' caption compares equal to "", so it also keeps the
                                            ' name.
                                            If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then
                                                MyMenu2.Text = Hierarchy.Caption
                                            End If
                                            MyMenu2.Tag = Hierarchy
                                            MyAddDimensionMenu.DropDownItems.Add(MyMenu2)
                                            ' Tag holds the Hierarchy so later handlers can
                                            ' identify it; AddLevels then fills the new item's own
                                            ' children.
                                            AddLevels(MyMenu2)
                                        Else
                                            ' A grouped hierarchy is placed under a folder item
                                            ' named after its DisplayFolder. That item is created
                                            ' once and reused by every later hierarchy in the same
                                            ' folder.
                                            Dim MyGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup = Nothing
                                            Dim GroupAlreadyAdded As Boolean = False
                                            Dim GroupMenu As System.Windows.Forms.ToolStripMenuItem = Nothing
                                            If Not MyDim.HierarchyGroups Is Nothing Then
                                                If MyDim.HierarchyGroups.Count > 0 Then
                                                    ' The group is looked up by the hierarchy's
                                                    ' DisplayFolder. If the lookup returns Nothing, the
                                                    ' hierarchy is not added at all.
                                                    MyGroup = MyDim.HierarchyGroups.Item(Hierarchy.DisplayFolder)
                                                    If Not MyGroup Is Nothing Then
                                                        If MyAddDimensionMenu.DropDownItems.Count > 0 Then
                                                            ' Searches the items already added for one whose Tag
                                                            ' is a HierarchyGroup with the same name. When
                                                            ' found, the Exit For leaves GroupMenu pointing at
                                                            ' that item.
                                                            For Each GroupMenu In MyAddDimensionMenu.DropDownItems
                                                                If Not GroupMenu.Tag Is Nothing AndAlso TypeOf GroupMenu.Tag Is GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup Then
                                                                    If DirectCast(GroupMenu.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.Server.HierarchyGroup).Name.Equals(Hierarchy.DisplayFolder) Then
                                                                        GroupAlreadyAdded = True
                                                                        Exit For
                                                                    End If
                                                                End If
                                                            Next
                                                        Else
                                                            GroupAlreadyAdded = False
                                                        End If
                                                        ' When no folder item matched, a new one is created
                                                        ' with icon 0 and tagged with the group, so later
                                                        ' searches find it.
                                                        If Not GroupAlreadyAdded Then
                                                            GroupMenu = New System.Windows.Forms.ToolStripMenuItem(MyGroup.Name, ImageList16Olap.Images(0))
                                                            GroupMenu.Tag = MyGroup
                                                            MyAddDimensionMenu.DropDownItems.Add(GroupMenu)
                                                        End If
                                                        If Not GroupMenu Is Nothing Then
                                                            ' Same origin-to-icon rule as for ungrouped
                                                            ' hierarchies. Here an origin outside the three
                                                            ' cases adds no item under the folder.
                                                            Select Case Hierarchy.HierarchyOrigin
                                                                Case HierarchyOriginEnum.USER_DEFINED
                                                                    Dim MyMenu2 As New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(48))
                                                                    If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then
                                                                        MyMenu2.Text = Hierarchy.Caption
                                                                    End If
                                                                    MyMenu2.Tag = Hierarchy
                                                                    GroupMenu.DropDownItems.Add(MyMenu2)
                                                                    AddLevels(MyMenu2)
                                                                Case HierarchyOriginEnum.USER_DERIVED
                                                                    Dim MyMenu2 As New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(47))
                                                                    If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then
                                                                        MyMenu2.Text = Hierarchy.Caption
                                                                    End If
                                                                    MyMenu2.Tag = Hierarchy
                                                                    GroupMenu.DropDownItems.Add(MyMenu2)
                                                                    AddLevels(MyMenu2)
                                                                Case HierarchyOriginEnum.ATTRIBUTE_HIERARCHY
                                                                    Dim MyMenu2 As New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(46))
                                                                    If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then
                                                                        MyMenu2.Text = Hierarchy.Caption
                                                                    End If
                                                                    MyMenu2.Tag = Hierarchy
                                                                    GroupMenu.DropDownItems.Add(MyMenu2)
                                                                    AddLevels(MyMenu2)
                                                            End Select
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    Else
                                        ' Essbase hierarchies are added flat under the dimension
                                        ' item, with no folders.
                                        Dim MyMenu2 As System.Windows.Forms.ToolStripMenuItem
                                        ' The icon depends on depth: fewer than 3 levels gives
                                        ' image 11, otherwise 46.
                                        If Hierarchy.Levels.Count < 3 Then
                                            MyMenu2 = New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(11))
                                        Else
                                            MyMenu2 = New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(46))
                                        End If

                                        If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then
                                            MyMenu2.Text = Hierarchy.Caption
                                        End If
                                        MyMenu2.Tag = Hierarchy
                                        MyAddDimensionMenu.DropDownItems.Add(MyMenu2)
                                        AddLevels(MyMenu2)
                                    End If
                                End If
                            Next
                        End If
                    Else
                        ' No hierarchy of this dimension is used yet, so AddHierarchies fills the
                        ' whole list under the clicked item.
                        AddHierarchies(MyAddDimensionMenu)
                    End If
                End If
            End If
            ' Stops after the first dimension whose UniqueName matched.
            Exit For
        Next
        ' The popup is shown again with the rebuilt items. This runs even if no dimension matched,
        ' but not after any early Exit Sub.
        PopupMenu.Show()

    End Sub

    ''' <summary>
    ''' Recursively empties a drop-down item: grandchildren are released before their parent, and
    ''' each item's image is disposed along with it.
    ''' </summary>
    Private Sub DisposeDropDownItems(ByVal MyMenu As System.Windows.Forms.ToolStripDropDownItem)
        If Not MyMenu.HasDropDownItems Then
            Exit Sub
        End If
        ' The items are copied to an array before Clear, so they can still be disposed after they
        ' leave the collection. An item with no children returns earlier, so the array always has
        ' at least one slot.
        Dim OldItems(MyMenu.DropDownItems.Count - 1) As System.Windows.Forms.ToolStripItem
        MyMenu.DropDownItems.CopyTo(OldItems, 0)
        MyMenu.DropDownItems.Clear()
        For Each OldItem As System.Windows.Forms.ToolStripItem In OldItems
            If TypeOf OldItem Is System.Windows.Forms.ToolStripDropDownItem Then
                DisposeDropDownItems(DirectCast(OldItem, System.Windows.Forms.ToolStripDropDownItem))
            End If
            ' The image is detached before the item is disposed and then disposed separately, so
            ' it is released together with its item.
            Dim OldImage As System.Drawing.Image = OldItem.Image
            OldItem.Image = Nothing
            OldItem.Dispose()
            If OldImage IsNot Nothing Then
                OldImage.Dispose()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds the given menu with one entry per cube dimension that can still be added.
    ''' Dimensions without true hierarchies get their levels at once; the others get their children
    ''' only when clicked.
    ''' </summary>
    Private Sub PrepareLevelMenus(ByRef MyMenu As System.Windows.Forms.ToolStripMenuItem)
        ' Old children are disposed first, so the menu is left empty when one of the following
        ' checks fails.
        DisposeDropDownItems(MyMenu)
        If Me.QueryTableResult Is Nothing Then
            Exit Sub
        End If
        ' As in the click handler, this flag is cleared before the cube and cell-set checks.
        QueryTableResult.ClearedAfterExecution = False
        If Me.mvarCurrentCube Is Nothing Then
            Exit Sub
        End If
        If Me.QueryTableResult.CellSet Is Nothing Then
            Exit Sub
        End If
        If Me.mvarCurrentCube.Dimensions Is Nothing Then
            Exit Sub
        End If
        If Me.mvarCurrentCube.Dimensions.Count <= 0 Then
            Exit Sub
        End If
        Dim DimensionsStrings As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryStrings = Nothing
        Dim HierarchiesStrings As QueryStrings = Nothing

        DimensionsStrings = Me.QueryTableResult.DimensionsStrings
        HierarchiesStrings = Me.QueryTableResult.HierarchiesStrings
        Dim HasHierachiesArray As Boolean
        If Not HierarchiesStrings Is Nothing AndAlso HierarchiesStrings.Count > 0 Then
            HasHierachiesArray = True
        Else
            HasHierachiesArray = False
        End If
        ' Unlike the click handler, every dimension of the cube is visited here, with no filter by
        ' name and no early exit.
        For Each MyDim As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Dimension In Me.mvarCurrentCube.Dimensions

            Dim DimAlreadyInArray As Boolean = False
            ' A dimension without true hierarchies is skipped when its UniqueName is already among
            ' the query's dimension strings.
            If Not MyDim.HasTrueHierarchies Then
                If Not DimensionsStrings Is Nothing AndAlso DimensionsStrings.Count > 0 Then
                    For Each Qstrings As QueryString In DimensionsStrings
                        If MyDim.UniqueName.Equals(Qstrings.Value) Then
                            DimAlreadyInArray = True
                            Exit For
                        End If
                    Next
                End If
                If Not DimAlreadyInArray Then
                    ' Virtual and regular dimensions differ only in icon (8 versus 6). Both are
                    ' tagged with the dimension and wired to OnMenuAddDimensionAddHierarchy, which
                    ' rebuilds the levels added here when the item is clicked.
                    If MyDim.IsVirtual Then
                        Dim MyAddDimensionMenu As New System.Windows.Forms.ToolStripMenuItem(MyDim.Name, ImageList16Olap.Images(8), New System.EventHandler(AddressOf OnMenuAddDimensionAddHierarchy))
                        If Not MyDim.Caption = "" AndAlso Not MyDim.Caption.Equals(MyDim.Name) Then
                            MyAddDimensionMenu.Text = MyDim.Caption

                        End If
                        MyAddDimensionMenu.Tag = MyDim
                        MyMenu.DropDownItems.Add(MyAddDimensionMenu)
                        AddLevels(MyAddDimensionMenu)
                    Else
                        Dim MyAddDimensionMenu As New System.Windows.Forms.ToolStripMenuItem(MyDim.Name, ImageList16Olap.Images(6), New System.EventHandler(AddressOf OnMenuAddDimensionAddHierarchy))
                        If Not MyDim.Caption = "" AndAlso Not MyDim.Caption.Equals(MyDim.Name) Then
                            MyAddDimensionMenu.Text = MyDim.Caption

                        End If
                        MyAddDimensionMenu.Tag = MyDim
                        MyMenu.DropDownItems.Add(MyAddDimensionMenu)
                        AddLevels(MyAddDimensionMenu)
                    End If
                End If
            Else
                ' Same paired-index count as in OnMenuAddDimensionAddHierarchy, so both methods
                ' agree on whether a dimension still has unused hierarchies.
                Dim NrHierarchiesAlready As Integer = 0
                If HasHierachiesArray Then
                    For Each Hierarchy As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Heirarchy In MyDim.Heirarchies
                        For i As Integer = 0 To HierarchiesStrings.Count - 1
                            If Hierarchy.UniqueName.Equals(HierarchiesStrings(i).Value) Then
                                If i <= DimensionsStrings.Count - 1 Then
                                    If Hierarchy.Dimension.UniqueName.Equals(DimensionsStrings(i).Value) Then
                                        NrHierarchiesAlready += 1
                                    End If
                                Else
                                    If Hierarchy.Dimension.UniqueName.Equals(GetDimensionNameFromUniqueName(HierarchiesStrings(i).Value)) Then
                                        NrHierarchiesAlready += 1
                                    End If
                                End If
                            End If
                        Next
                    Next
                End If
                ' A dimension appears only while it has at least one unused hierarchy.
                If MyDim.Heirarchies.Count > NrHierarchiesAlready Then

                    Dim ImagePos As Integer = 0
                    If MyDim.IsVirtual Then
                        ImagePos = 8
                    Else
                        ImagePos = 6
                    End If

                    ' The item gets no children here; OnMenuAddDimensionAddHierarchy fills them
                    ' from the Dimension in Tag when the item is clicked.
                    Dim MyAddDimensionMenu As New System.Windows.Forms.ToolStripMenuItem(MyDim.Name, ImageList16Olap.Images(ImagePos), New System.EventHandler(AddressOf OnMenuAddDimensionAddHierarchy))
                    If Not MyDim.Caption = "" AndAlso Not MyDim.Caption.Equals(MyDim.Name) Then
                        MyAddDimensionMenu.Text = MyDim.Caption
                    End If
                    MyAddDimensionMenu.Tag = MyDim
                    MyMenu.DropDownItems.Add(MyAddDimensionMenu)

                End If
            End If
        Next
    End Sub

End Class
End Namespace
