' Builds the right-click context menu for the query designer's dimension source panel.
' PreparePopupMenu empties PopupMenu, then recreates every menu item into class members that other
' handlers of the class can read. It then nests the submenu children and disables most items. Next
' it adds a shared head, a group of items that depends on mvarDisplayMode, and a shared tail.
' Images are attached last, and only when the image lists hold images. Any exception is swallowed
' by an empty Catch, so a failure part way leaves the menu partly built with no error raised.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Interfaces
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Common
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class QueryDesignerDimensionSource
    Inherits DimensionAllSource

#Region " Members declaration "

#End Region

#Region " Constants declaration "

#End Region

#Region " Visible Members declaration "

#End Region

    ''' <summary>
    ''' Rebuilds the whole menu on each call instead of updating it, so item state such as Enabled
    ''' or Checked reflects only what this method sets plus whatever is changed afterwards.
    ''' </summary>
    Public Overrides Sub PreparePopupMenu()
        Try

            Dim newMenuItem As System.Windows.Forms.ToolStripMenuItem

            ' The clear only runs when PopupMenu exists and has items; if PopupMenu is Nothing,
            ' the first Items.Add below throws, the empty Catch absorbs it, and the method simply
            ' ends with no menu.
            If Not (PopupMenu Is Nothing) AndAlso (PopupMenu.Items.Count > 0) Then
                PopupMenu.Items.Clear()
            End If

            ' Every item is a new instance on each call, so references to items from a previous
            ' build no longer point at anything in the current menu; captions come from the
            ' POPUP_MENU_ constants.
            menuCut = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CUT)
            menuCopy = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_COPY)
            menuPaste = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_PASTE)
            menuDelete = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_DELETE)
            menuEdit = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_EDIT)
            menuProperties = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_PROPERTIES)
            menuRefresh = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_REFRESH)
            menuSearchMembers = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_SEARCH_MEMBERS)

            menuOlapAddToRows = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_TO_ROWS)
            menuOlapAddToColumns = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_TO_COLUMNS)
            menuOlapAddToFilter = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_TO_FILTER)
            menuOlapAddToMeasures = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_TO_DATA)
            menuOlapAddToMemberProperties = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_TO_MEMBER_PROPERTIES)

            menuClear = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR)
            menuClearRows = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR_ROWS)
            menuClearColumns = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR_COLUMNS)
            menuClearFilter = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR_FILTER)
            menuClearMeasures = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR_DATA)
            menuClearMemberProperties = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CLEAR_MEMBER_PROPERTY)

            menuOlapAddMembers = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_MEMBERS)
            menuOlapAddMembersToRows = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_MEMBERS_TO_ROWS)
            menuOlapAddMembersToColumns = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_MEMBERS_TO_COLUMNS)
            menuOlapAddMembersToFilter = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_ADD_MEMBERS_TO_FILTER)

            ' Export and Import each get their own My Catalog and Master Catalog children; the
            ' captions repeat, but the four children are separate objects, so a handler can tell
            ' export from import by reference.
            MenuExport = New System.Windows.Forms.ToolStripMenuItem("Export to Catalog...")
            MenuImport = New System.Windows.Forms.ToolStripMenuItem("Import from Catalog")
            MenuExportLocal = New System.Windows.Forms.ToolStripMenuItem("My Catalog")
            MenuExportMaster = New System.Windows.Forms.ToolStripMenuItem("Master Catalog")

            menuClearCache = New System.Windows.Forms.ToolStripMenuItem("Clear|Cache")
            menuClearMember = New System.Windows.Forms.ToolStripMenuItem("Clear|Member")

            MenuImportLocal = New System.Windows.Forms.ToolStripMenuItem("My Catalog")
            MenuImportMaster = New System.Windows.Forms.ToolStripMenuItem("Master Catalog")

            MenuImport.DropDownItems.Add(MenuImportLocal)
            MenuImport.DropDownItems.Add(MenuImportMaster)

            MenuExport.DropDownItems.Add(MenuExportLocal)
            MenuExport.DropDownItems.Add(MenuExportMaster)

            menuFind = New System.Windows.Forms.ToolStripMenuItem("Find...")

            ' The Sort children are added by caption only and the created items are not kept, so
            ' anything acting on them must find them by text or through menuSort.DropDownItems;
            ' the whole Sort entry starts hidden.
            menuSort = New System.Windows.Forms.ToolStripMenuItem("Sort")
            menuSort.DropDownItems.Add("By Name")
            menuSort.DropDownItems.Add("By Design")
            menuSort.Visible = False

            ' Cube Views starts hidden. m_AddCubeViews is called once for each of the dimension,
            ' measure and member view types before the cached view entry is considered.
            menuCubeViews = New System.Windows.Forms.ToolStripMenuItem("Cube Views")
            menuCubeViews.Visible = False
            m_AddCubeViews(CubeView.CubeViewTypeEnum.CubeView_DimensionType)
            m_AddCubeViews(CubeView.CubeViewTypeEnum.CubeView_MeasureType)
            m_AddCubeViews(CubeView.CubeViewTypeEnum.CubeView_MemberType)
            ' The cached cube view gets an entry only if the current cube still contains its GUID,
            ' so a view no longer in the cube is not offered; the entry keeps the CubeView object
            ' in Tag and is followed by a separator.
            If Not Me.mvarQueryDesigner.CachedCubeView Is Nothing Then
                If mvarCube.CubeViews.Contains(Me.mvarQueryDesigner.CachedCubeView.GUID) Then
                    newMenuItem = New System.Windows.Forms.ToolStripMenuItem(Me.mvarQueryDesigner.CachedCubeView.Name)
                    ' Index 32 is read only when the list holds more than 32 images; for example,
                    ' 33 images give indices 0 to 32, so index 32 exists.
                    If Not (Me.ImageList16Olap Is Nothing) AndAlso Me.ImageList16Olap.Images.Count > 32 Then
                        newMenuItem.Image = Me.ImageList16Olap.Images(32)
                    End If
                    newMenuItem.Tag = Me.mvarQueryDesigner.CachedCubeView
                    menuCubeViews.DropDownItems.Add(newMenuItem)
                    menuCubeViews.DropDownItems.Add(New System.Windows.Forms.ToolStripSeparator())
                End If
            End If
            ' Called on every rebuild with the designer's SelectedCubeView, after the cached view
            ' entry is added and before the compatibility and manage entries.
            OnCubeViewChanged(New CubeViewChangedEventArgs(Me.mvarQueryDesigner.SelectedCubeView))

            ' The string Tags COMPATIBILITY and MANAGE set these two entries apart from view
            ' entries, whose Tag is a CubeView object; Checked copies the designer flag only at
            ' build time.
            newMenuItem = New System.Windows.Forms.ToolStripMenuItem("Use Dimension/Measure Compatibility")
            newMenuItem.Tag = "COMPATIBILITY"
            newMenuItem.Checked = Me.mvarQueryDesigner.UseDimensionMeasureCompatibility
            menuCubeViews.DropDownItems.Add(newMenuItem)

            newMenuItem = New System.Windows.Forms.ToolStripMenuItem("Manage Cube Views...")
            newMenuItem.Tag = "MANAGE"
            menuCubeViews.DropDownItems.Add(newMenuItem)

            ' Every item listed here starts disabled and nothing in this method enables them.
            ' Items not listed keep the ToolStripMenuItem default of enabled: menuClear, Export,
            ' Import, Cube Views, Sort and the mode-specific create items.
            menuCut.Enabled = False
            menuCopy.Enabled = False
            menuPaste.Enabled = False
            menuEdit.Enabled = False
            menuDelete.Enabled = False
            menuProperties.Enabled = False
            menuRefresh.Enabled = False
            menuSearchMembers.Enabled = False

            menuOlapAddToRows.Enabled = False
            menuOlapAddToColumns.Enabled = False
            menuOlapAddToFilter.Enabled = False
            menuOlapAddToMeasures.Enabled = False
            menuOlapAddToMemberProperties.Enabled = False

            menuClearRows.Enabled = False
            menuClearColumns.Enabled = False
            menuClearFilter.Enabled = False
            menuClearMeasures.Enabled = False
            menuClearMemberProperties.Enabled = False

            menuClearCache.Enabled = False
            menuClearMember.Enabled = False

            menuOlapAddMembers.Enabled = False
            menuOlapAddMembersToRows.Enabled = False
            menuOlapAddMembersToColumns.Enabled = False
            menuOlapAddMembersToFilter.Enabled = False

            menuFind.Enabled = False

            ' Children go into their submenus here, so the parent entries already carry them when
            ' they are added to PopupMenu below.
            menuOlapAddMembers.DropDownItems.Add(menuOlapAddMembersToRows)
            menuOlapAddMembers.DropDownItems.Add(menuOlapAddMembersToColumns)
            menuOlapAddMembers.DropDownItems.Add(menuOlapAddMembersToFilter)

            menuClear.DropDownItems.Add(menuClearRows)
            menuClear.DropDownItems.Add(menuClearColumns)
            menuClear.DropDownItems.Add(menuClearFilter)
            menuClear.DropDownItems.Add(menuClearMeasures)
            menuClear.DropDownItems.Add(menuClearMemberProperties)

            ' The order of these Add calls is the display order; Add to Measures appears between
            ' Columns and Filter even though it is created after Filter.
            PopupMenu.Items.Add(menuOlapAddToRows)
            PopupMenu.Items.Add(menuOlapAddToColumns)
            PopupMenu.Items.Add(menuOlapAddToMeasures)
            PopupMenu.Items.Add(menuOlapAddToFilter)
            PopupMenu.Items.Add(menuOlapAddToMemberProperties)
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            PopupMenu.Items.Add(menuOlapAddMembers)

            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            PopupMenu.Items.Add(menuSearchMembers)
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())

            ' The display-mode blocks compare against distinct single values, so at most one of
            ' them runs. menuEdit and menuDelete are therefore added at most once, and in KPIs or
            ' any other mode they do not appear at all.
            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_AutoLayout OrElse Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_ExtendedView Then
                menuCreateCalculatedMember = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_MEMBER)
                menuCreateCalculatedSet = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_SET)
                PopupMenu.Items.Add(menuCreateCalculatedMember)
                PopupMenu.Items.Add(menuCreateCalculatedSet)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(menuEdit)
                PopupMenu.Items.Add(menuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            End If

            ' Only the named-set group items receive OLAP images further down; the two Inner Query
            ' items keep no image.
            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_NamedSets Then
                menuCreateNamedSetGroup = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_NAMED_SET_GROUP)
                menuCreateNamedSet = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_NAMED_SET)
                MenuCreateInnerQueryGroup = New System.Windows.Forms.ToolStripMenuItem("Create Inner Query group...")
                MenuCreateInnerQuery = New System.Windows.Forms.ToolStripMenuItem("Create Inner Query...")
                PopupMenu.Items.Add(menuCreateNamedSetGroup)
                PopupMenu.Items.Add(menuCreateNamedSet)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(MenuCreateInnerQueryGroup)
                PopupMenu.Items.Add(MenuCreateInnerQuery)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(menuEdit)
                PopupMenu.Items.Add(menuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            End If

            ' Cut, Copy and Paste are shown only in Measures mode, although they are created and
            ' get images in every mode.
            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_Measures Then
                menuCreateMeasureGroup = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_MEASURE_GROUP)
                menuCreateMeasure = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_CREATE_MEASURE)
                PopupMenu.Items.Add(menuCreateMeasureGroup)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(menuCreateMeasure)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(menuCut)
                PopupMenu.Items.Add(menuCopy)
                PopupMenu.Items.Add(menuPaste)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
                PopupMenu.Items.Add(menuEdit)
                PopupMenu.Items.Add(menuDelete)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            End If

            ' KPIs mode adds just the view item and its separator, with no Edit or Delete.
            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_KPIs Then
                menuViewKPIs = New System.Windows.Forms.ToolStripMenuItem(POPUP_MENU_VIEW_KPIS)
                PopupMenu.Items.Add(menuViewKPIs)
                PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            End If

            ' From here on, every item is added regardless of display mode.
            PopupMenu.Items.Add(MenuExport)
            PopupMenu.Items.Add(MenuImport)
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            PopupMenu.Items.Add(menuRefresh)
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            PopupMenu.Items.Add(menuClear)
            PopupMenu.Items.Add(menuClearCache)
            PopupMenu.Items.Add(menuClearMember)
            PopupMenu.Items.Add(New System.Windows.Forms.ToolStripSeparator())
            PopupMenu.Items.Add(menuProperties)

            ' Find, Cube Views and Sort follow Properties with no separator before them; Cube
            ' Views and Sort stay hidden.
            PopupMenu.Items.Add(menuFind)
            PopupMenu.Items.Add(menuCubeViews)
            PopupMenu.Items.Add(menuSort)

            ' The check only makes sure the list is not empty. If it holds fewer images than an
            ' index used below, for example fewer than 176 before reaching index 175, that lookup
            ' throws, the Catch ends the method, and the remaining items get no image.
            If Me.ImageList16 Is Nothing OrElse Me.ImageList16.Images.Count <= 0 Then Exit Sub
            menuCut.Image = Me.ImageList16.Images(23)
            menuCopy.Image = Me.ImageList16.Images(24)
            menuPaste.Image = Me.ImageList16.Images(25)
            menuClear.Image = Me.ImageList16.Images(36)
            menuClearCache.Image = Me.ImageList16.Images(36)
            menuClearMember.Image = Me.ImageList16.Images(28)
            menuClearRows.Image = Me.ImageList16.Images(36)
            menuClearColumns.Image = Me.ImageList16.Images(36)
            menuClearFilter.Image = Me.ImageList16.Images(36)
            menuClearMeasures.Image = Me.ImageList16.Images(36)
            menuClearMemberProperties.Image = Me.ImageList16.Images(36)
            menuDelete.Image = Me.ImageList16.Images(28)
            menuProperties.Image = Me.ImageList16.Images(30)
            menuRefresh.Image = Me.ImageList16.Images(29)
            menuSearchMembers.Image = Me.ImageList16.Images(157)
            menuOlapAddToRows.Image = Me.ImageList16.Images(9)
            menuOlapAddToColumns.Image = Me.ImageList16.Images(10)
            menuOlapAddToFilter.Image = Me.ImageList16.Images(11)
            menuOlapAddToMeasures.Image = Me.ImageList16.Images(10)
            menuOlapAddToMemberProperties.Image = Me.ImageList16.Images(13)
            menuOlapAddMembersToRows.Image = Me.ImageList16.Images(9)
            menuOlapAddMembersToColumns.Image = Me.ImageList16.Images(10)
            menuOlapAddMembersToFilter.Image = Me.ImageList16.Images(11)

            MenuExport.Image = Me.ImageList16.Images(174)
            MenuImport.Image = Me.ImageList16.Images(175)

            ' When the OLAP list is missing or empty, only the OLAP images are skipped; the images
            ' already set from ImageList16 stay.
            If Me.ImageList16Olap Is Nothing OrElse Me.ImageList16Olap.Images.Count <= 0 Then Exit Sub

            ' These mode tests match the ones that created the items, so only items built in this
            ' call are touched; without them, an item from an earlier build in another mode, or
            ' Nothing, would be used.
            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_Measures Then
                menuCreateMeasureGroup.Image = Me.ImageList16Olap.Images(29)
                menuCreateMeasure.Image = Me.ImageList16Olap.Images(31)
            End If

            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_NamedSets Then
                menuCreateNamedSetGroup.Image = Me.ImageList16Olap.Images(41)
                menuCreateNamedSet.Image = Me.ImageList16Olap.Images(42)
            End If

            If Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_AutoLayout OrElse Me.mvarDisplayMode = DisplayModeEnum.DimensionDisplayMode_ExtendedView Then
                menuCreateCalculatedMember.Image = Me.ImageList16Olap.Images(34)
                menuCreateCalculatedSet.Image = Me.ImageList16Olap.Images(42)
            End If

            ' Set in every display mode, because the Add Members entry is part of the shared head
            ' of the menu.
            menuOlapAddMembers.Image = Me.ImageList16Olap.Images(33)

        Catch ex As System.Exception
        End Try
    End Sub

End Class
End Namespace
