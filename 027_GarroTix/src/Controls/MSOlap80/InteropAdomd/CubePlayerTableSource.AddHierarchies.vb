' Builds a submenu of hierarchies for the dimension stored in a menu's Tag. An icon is chosen from
' the server type and the hierarchy origin. On non-Essbase servers, hierarchies in a display
' folder are grouped under folder menus, which are found again by the HierarchyGroup held in their
' Tag. Each hierarchy item gets its Tag set to the hierarchy before AddLevels fills it.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server

Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource

        ''' <summary>
        ''' Lists every hierarchy of the dimension in MyMenu's Tag under MyMenu, for a dimension of
        ''' which no hierarchy is in the query yet: the same items, icons and display-folder menus
        ''' that the add-dimension menu builds for the hierarchies still missing, each with its
        ''' levels.
        ''' </summary>
        Private Sub AddHierarchies(ByVal MyMenu As System.Windows.Forms.ToolStripMenuItem)
            Dim MyDim As Dimension = TryCast(MyMenu.Tag, Dimension)
            ' A Tag that is not a Dimension, or a dimension with no hierarchy collection, leaves
            ' the menu unchanged.
            If MyDim Is Nothing OrElse MyDim.Heirarchies Is Nothing Then Exit Sub

            Dim IsEssbase As Boolean = MyDim.ServerType = OlapServerType.Essbase OrElse MyDim.ServerType = OlapServerType.ESSBASE_PROVIDER OrElse MyDim.ServerType = OlapServerType.ESSBASE7 OrElse MyDim.ServerType = OlapServerType.ESSBASE71
            For Each Hierarchy As Heirarchy In MyDim.Heirarchies
                Dim ImagePos As Integer = 0
                If IsEssbase Then
                    ' Essbase icons depend only on depth: a hierarchy with 0 to 2 levels gets 11,
                    ' and one with 3 or more gets 46.
                    ImagePos = If(Hierarchy.Levels.Count < 3, 11, 46)
                Else
                    ' An origin outside these three cases keeps image 0.
                    Select Case Hierarchy.HierarchyOrigin
                        Case HierarchyOriginEnum.USER_DEFINED : ImagePos = 48
                        Case HierarchyOriginEnum.USER_DERIVED : ImagePos = 47
                        Case HierarchyOriginEnum.ATTRIBUTE_HIERARCHY : ImagePos = 46
                    End Select
                End If
                Dim MyItem As New System.Windows.Forms.ToolStripMenuItem(Hierarchy.Name, ImageList16Olap.Images(ImagePos))
                ' The caption replaces the name only when it is non-empty and differs; otherwise
                ' the item shows the name.
                If Not Hierarchy.Caption = "" AndAlso Not Hierarchy.Caption.Equals(Hierarchy.Name) Then MyItem.Text = Hierarchy.Caption
                MyItem.Tag = Hierarchy

                ' A hierarchy in a display folder goes under that folder's menu, made once.
                Dim ParentMenu As System.Windows.Forms.ToolStripMenuItem = MyMenu
                If Not IsEssbase AndAlso Not Hierarchy.HierarchyGroup Is Nothing AndAlso Not MyDim.HierarchyGroups Is Nothing Then
                    ' The folder is looked up by DisplayFolder, even though the test above checks
                    ' HierarchyGroup.
                    Dim MyGroup As HierarchyGroup = MyDim.HierarchyGroups.Item(Hierarchy.DisplayFolder)
                    If Not MyGroup Is Nothing Then
                        ParentMenu = Nothing
                        ' The search matches items by their HierarchyGroup Tag name. For example,
                        ' the second hierarchy in folder "Dates" reuses the menu that was created
                        ' for the first.
                        For Each GroupMenu As System.Windows.Forms.ToolStripItem In MyMenu.DropDownItems
                            If TypeOf GroupMenu.Tag Is HierarchyGroup AndAlso DirectCast(GroupMenu.Tag, HierarchyGroup).Name.Equals(MyGroup.Name) Then
                                ParentMenu = DirectCast(GroupMenu, System.Windows.Forms.ToolStripMenuItem)
                                Exit For
                            End If
                        Next
                        If ParentMenu Is Nothing Then
                            ParentMenu = New System.Windows.Forms.ToolStripMenuItem(MyGroup.Name, ImageList16Olap.Images(0))
                            ParentMenu.Tag = MyGroup
                            MyMenu.DropDownItems.Add(ParentMenu)
                        End If
                    End If
                End If
                ParentMenu.DropDownItems.Add(MyItem)
                ' MyItem's Tag must be set before this call.
                AddLevels(MyItem)
            Next
        End Sub

    End Class

End Namespace
