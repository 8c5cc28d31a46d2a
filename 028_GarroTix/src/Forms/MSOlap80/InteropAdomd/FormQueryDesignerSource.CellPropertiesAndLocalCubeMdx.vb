' Two jobs are handled here: editing the cell-property settings through a modal dialog, and
' building the text of an MDX CREATE GLOBAL CUBE statement from the query designer's current
' layout. The dialog routine copies the form's cell_* fields into DialogCellProperties and writes
' them back only when the user confirms. The cube routine makes several passes: measures, then row
' and column hierarchies, then filter levels and members. The filter pass reads both the
' designer's FilterParserObjects and the filter list view's rows, and each pass fills its own
' string section. The sections are then joined inside one parenthesised FROM clause. That routine
' also sets the shared LOCAL_CUBE_Do_we_have_Measures flag, which depends on the form's
' IsItEditLocalCube and QueryDesigner state.
Imports GarroTix.Dialogs.MSOlap80.InteropAdomd

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

    ''' <summary>
    ''' Opens DialogCellProperties modally and seeds it with the form's current cell property fields
    ''' and the server generation. The edited values are written back only when the dialog reports
    ''' DialogOk, so on cancel the form's fields stay as they were. Both image lists default to
    ''' Nothing and are passed to the dialog unchanged.
    ''' </summary>
    Private Sub CELL_PRPERTIES_Select_dialog(Optional ByVal FormImageList16 As ImageList = Nothing, Optional ByVal FormImageListOLAP16 As ImageList = Nothing)
        Try
            Dim DialogSucceded As Boolean = False
            Dim FormNew As New DialogCellProperties("", "")
            ' Only the Analisis_Services_2000 server type maps to "2000"; every other server type
            ' is treated as "2005".
            If (SelectedCube.ServerType = Connectors.MSOlap80.AdomdInterop.Server.OlapServerType.Analisis_Services_2000) Then
                FormNew.serverIs = "2000"
            Else
                FormNew.serverIs = "2005"
            End If
            ' CellPropertiesActive starts from IsUseCell_Properties, and after OK its final value
            ' is copied back into IsUseCell_Properties.
            If IsUseCell_Properties = True Then
                FormNew.CellPropertiesActive = True
            Else
                FormNew.CellPropertiesActive = False
            End If
            FormNew.cell_BACK_COLOR = cell_BACK_COLOR
            FormNew.cell_FORE_COLOR = cell_FORE_COLOR
            FormNew.cell_FONT_FLAGS = cell_FONT_FLAGS
            FormNew.cell_FONT_SIZE = cell_FONT_SIZE
            FormNew.cell_VALUE = cell_VALUE
            FormNew.cell_FORMAT_STRING = cell_FORMAT_STRING
            FormNew.cell_FORMATTED_VALUE = cell_FORMATTED_VALUE
            FormNew.cell_NON_EMPTY_BEHAVIOR = cell_NON_EMPTY_BEHAVIOR
            FormNew.cell_CELL_ORDINAL = cell_CELL_ORDINAL
            FormNew.cell_SOLVE_ORDER = cell_SOLVE_ORDER
            FormNew.cell_CELL_EVALUATION_LIST = cell_CELL_EVALUATION_LIST
            FormNew.cell_BACK_COLOR = cell_BACK_COLOR
            ' The image lists are assigned ahead of SetButtonIcons and ShowDialog. ShowDialog
            ' blocks until the user closes the dialog, so the DialogOk check below reads its final
            ' state.
            FormNew.ImageList16 = FormImageList16
            FormNew.ImageList16Olap = FormImageListOLAP16
            FormNew.SetButtonIcons()
            FormNew.ShowDialog()
            ' CELL_PROPERTIES_FLAG is set to True on every OK, even when no value was changed in
            ' the dialog.
            If FormNew.DialogOk = True Then
                DialogSucceded = True
                Me.cell_BACK_COLOR = FormNew.cell_BACK_COLOR
                Me.cell_FORE_COLOR = FormNew.cell_FORE_COLOR
                Me.cell_FONT_FLAGS = FormNew.cell_FONT_FLAGS
                Me.cell_FONT_SIZE = FormNew.cell_FONT_SIZE
                Me.cell_VALUE = FormNew.cell_VALUE
                Me.cell_FORMAT_STRING = FormNew.cell_FORMAT_STRING
                Me.cell_FORMATTED_VALUE = FormNew.cell_FORMATTED_VALUE
                Me.cell_NON_EMPTY_BEHAVIOR = FormNew.cell_NON_EMPTY_BEHAVIOR
                Me.cell_CELL_ORDINAL = FormNew.cell_CELL_ORDINAL
                Me.cell_SOLVE_ORDER = FormNew.cell_SOLVE_ORDER
                Me.cell_CELL_EVALUATION_LIST = FormNew.cell_CELL_EVALUATION_LIST
                CELL_PROPERTIES_FLAG = True
                IsUseCell_Properties = FormNew.CellPropertiesActive
            End If
            ' The dialog is closed and disposed on both the OK and the cancel path. An exception
            ' raised earlier skips these lines and goes straight to the handler.
            FormNew.Close()
            FormNew.Dispose()
            FormNew = Nothing
            If DialogSucceded = False Then
                Exit Sub
            End If
        Catch ex1 As Exception
            ' Any failure while preparing or showing the dialog is reported with its message, and
            ' the cursor is reset to the default. The form's cell fields keep whatever had been
            ' copied back before the failure.
            MessageBox.Show(ex1.Message)
            Me.Cursor = Cursors.Default
        End Try
    End Sub

#Region "UsedForLocalCuleStart"
#Region "LocalCubeMDX"
    ''' <summary>
    ''' Returns the statement text built from the designer's measure, row, column and filter
    ''' objects. LOCAL_CUBE_Do_we_have_Measures is cleared first and set only when at least one
    ''' non-calculated measure is found, so callers can read it after the call.
    ''' </summary>
    Private Function LOCAL_CUBE_PrepareMDX_With_Name(ByVal FileNameAndPath As String, ByVal InnerCubeName As String) As String
        LOCAL_CUBE_Do_we_have_Measures = False
        ' In edit mode, empty inputs get placeholder values so the statement still has a cube name
        ' and a Storage path. Outside edit mode, an empty name yields "CREATE GLOBAL CUBE []" and
        ' an empty path yields "Storage ''".
        If IsItEditLocalCube = True Then
            If String.IsNullOrEmpty(InnerCubeName) = True Then
                InnerCubeName = "LocalCubeName"
            End If
            If String.IsNullOrEmpty(FileNameAndPath) = True Or FileNameAndPath = "\.cub" Then
                FileNameAndPath = "\FilePath\"
            End If
        End If

        ' The indentation unit is five spaces. line3tab (15 spaces) prefixes each entry inside the
        ' outer parentheses, and line4tab (20 spaces) prefixes each LEVEL or MEMBER inside a
        ' DIMENSION block.
        Dim line1tab As String = "     "
        Dim line2tab As String = line1tab & line1tab
        Dim line3tab As String = line2tab & line1tab
        Dim line4tab As String = line3tab & line1tab
        Dim line5tab As String = line4tab & line1tab
        Dim ItemCount As Integer = 0
        Dim LocalCubeString As String = ""
        Dim MDX_PART_OLAP_LocalCube_Measures As String = ""
        Dim MDX_PART_OLAP_LocalCube_Rows As String = ""
        Dim MDX_PART_OLAP_LocalCube_Columns As String = ""
        Dim MDX_PART_OLAP_LocalCube_FilterPart As String = ""
        Dim BaseCubeName As String = ""
        ' The base cube name is wrapped in brackets and prefixed to every MEASURE and DIMENSION
        ' entry; for example, cube Sales gives [Sales].
        BaseCubeName = "[" + Me.QueryDesigner.CubeName + "]"
        Dim MeasureElement As Connectors.MSOlap80.AdomdInterop.Server.Measure = Nothing
        Dim MeasureElement2 As Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        Try
            ' Only non-calculated measures in the data area become MEASURE entries; calculated
            ' members are skipped. Each entry after the first puts its comma on a line of its own.
            ' For example, measures Amount and Qty of cube Sales give "MEASURE [Sales].[Amount]",
            ' "," and "MEASURE [Sales].[Qty]" on three lines.
            For Each ParserObj In Me.QueryDesigner.DataParserObjects
                If TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Measure Then
                    MeasureElement = ParserObj.ServerObject
                    If MeasureElement.IsCalculatedMember = False Then
                        If ItemCount = 0 Then
                            MDX_PART_OLAP_LocalCube_Measures += vbCrLf + line3tab + "MEASURE " + BaseCubeName + ".[" + MeasureElement.Name + "]"
                        Else
                            MDX_PART_OLAP_LocalCube_Measures += vbCrLf + line3tab + "," + vbCrLf + line3tab + "MEASURE " + BaseCubeName + ".[" + MeasureElement.Name + "]"
                        End If
                        ItemCount += 1
                        LOCAL_CUBE_Do_we_have_Measures = True
                    End If
                End If
            Next

            ItemCount = 0
            ' Row objects that are whole hierarchies become DIMENSION entries using the
            ' hierarchy's unique name. A member or level on rows is not added to the statement;
            ' its caption is passed to LOCAL_CUBE_MESSAGE with 0.
            For Each ParserObj In Me.QueryDesigner.RowParserObjects
                If TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                    If ItemCount = 0 Then
                        MDX_PART_OLAP_LocalCube_Rows += vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                    Else
                        MDX_PART_OLAP_LocalCube_Rows += vbCrLf + line3tab + "," + vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                    End If
                    ' Counts only hierarchies, so the first DIMENSION entry gets no leading comma.
                    ItemCount += 1

                ElseIf TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Member Then
                    LOCAL_CUBE_MESSAGE(0, (CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).Caption))
                ElseIf TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Level Then
                    LOCAL_CUBE_MESSAGE(0, (CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Level).Caption))
                End If
            Next

            ItemCount = 0
            ' Columns are handled like rows, except that 1 is passed to LOCAL_CUBE_MESSAGE instead
            ' of 0. The row and column sections are kept apart here and joined later with a comma
            ' line between them.
            For Each ParserObj In Me.QueryDesigner.ColumnParserObjects
                If TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                    If ItemCount = 0 Then
                        MDX_PART_OLAP_LocalCube_Columns += vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                    Else
                        MDX_PART_OLAP_LocalCube_Columns += vbCrLf + line3tab + "," + vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Heirarchy).UniqueName
                    End If
                    ItemCount += 1
                ElseIf TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Member Then
                    LOCAL_CUBE_MESSAGE(1, (CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).Caption))
                ElseIf TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Level Then
                    LOCAL_CUBE_MESSAGE(1, (CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Level).Caption))
                End If
            Next

            ' Records each distinct hierarchy unique name of the filter objects once in
            ' HeirarchyHas and counts the distinct names in ItemCount. Both branches of the inner
            ' If are empty, so this loop appends no text.
            ItemCount = 0
            Dim HeirarchyHas As New List(Of String)
            Dim MDX_PART_OLAP_LocalCube_ItemCountString As String = ""
            For Each ParserObj In Me.QueryDesigner.FilterParserObjects
                If HeirarchyHas.Contains(ParserObj.HierarchyUniqueName) = False Then
                    HeirarchyHas.Add(ParserObj.HierarchyUniqueName)
                    If ItemCount = 0 Then
                    Else
                    End If
                    ItemCount += 1
                End If
            Next

            Dim HLevels As New List(Of String)
            Dim MDX_PART_OLAP_LocalCube_Level_MEMBER_String As String = ""
            Dim HAllFilterItems As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(False, False)
            Dim HAllHierarchies As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(False, False)
            Dim HAllLevels As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(False, False)
            Dim HAllMembers As New GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObjects(False, False)
            Dim IsThereAny As Boolean = False
            Dim IsThereAtLeastOneMember As Boolean = False
            Dim AllLevelsCount As Integer = 0
            Dim AllMembersCount As Integer = 0

            Dim IsAnyMembersWithAttributeHierarchy As Boolean = False
            Dim IsAnyMembersWithOutAttributeHierarchy As Boolean = False
            Dim IsAnyLevelsWithAttributeHierarchy As Boolean = False
            Dim IsAnyLevelsWithOutAttributeHierarchy As Boolean = False
            ' Sorts the filter objects by server type: levels go into HAllLevels, members into
            ' HAllMembers, and both into HAllFilterItems, which the LEVEL/MEMBER passes search by
            ' unique name. Hierarchy objects on the filter are not collected here. The four
            ' attribute-hierarchy flags record whether any level or member belongs to an attribute
            ' hierarchy or to a non-attribute one.
            For Each ParserObj In Me.QueryDesigner.FilterParserObjects
                If TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Level Then
                    Dim TheLevel As Connectors.MSOlap80.AdomdInterop.Server.Level = CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Level)
                    HAllFilterItems.Add(ParserObj)
                    HAllHierarchies.Add(ParserObj)
                    HAllLevels.Add(ParserObj)
                    AllLevelsCount += 1
                    IsThereAny = True
                    If TheLevel.Heirarchy.IsAttributeHierarchy = True Then
                        IsAnyLevelsWithAttributeHierarchy = True
                    Else
                        IsAnyLevelsWithOutAttributeHierarchy = True
                    End If
                ElseIf TypeOf (ParserObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Member Then
                    Dim TheMember As Connectors.MSOlap80.AdomdInterop.Server.Member = CType(ParserObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member)
                    HAllFilterItems.Add(ParserObj)
                    HAllHierarchies.Add(ParserObj)
                    HAllMembers.Add(ParserObj)
                    AllMembersCount += 1
                    IsThereAtLeastOneMember = True
                    IsThereAny = True
                    If TheMember.Heirarchy.IsAttributeHierarchy = True Then
                        IsAnyMembersWithAttributeHierarchy = True
                    Else
                        IsAnyMembersWithOutAttributeHierarchy = True
                    End If
                End If
            Next

            ' With more than one member, appends each member's hierarchy unique name after a "|||"
            ' separator; for example, two members on [Date] give "|||[Date]|||[Date]".
            Dim Lastname As String = ""
            Dim AllMembersCount_Ind As Integer = 0
            If AllMembersCount > 1 Then
                For Each ParserObj In HAllMembers
                    If Lastname.Contains(ParserObj.HierarchyUniqueName) = True And AllMembersCount_Ind > 0 Then
                        Lastname = Lastname + "|||" + ParserObj.HierarchyUniqueName
                        AllMembersCount_Ind += 1
                    Else
                        Lastname = Lastname + "|||" + ParserObj.HierarchyUniqueName
                        AllMembersCount_Ind += 1
                    End If
                Next
            End If

            ' Lastname is cleared and rebuilt the same way from the levels' hierarchy names, but
            ' only when there is more than one level.
            Lastname = ""
            Dim AllHierarchyCount_Ind As Integer = 0
            If AllLevelsCount > 1 Then
                For Each ParserObj In HAllLevels
                    If Lastname.Contains(ParserObj.HierarchyUniqueName) = True AndAlso AllHierarchyCount_Ind > 0 Then
                        Lastname = Lastname + "|||" + ParserObj.HierarchyUniqueName
                        AllHierarchyCount_Ind += 1
                    Else
                        Lastname = Lastname + "|||" + ParserObj.HierarchyUniqueName
                        AllHierarchyCount_Ind += 1
                    End If
                Next
            End If

            ' This pass writes one DIMENSION block per hierarchy that has at least one filter
            ' level. A hierarchy whose filter holds only members gets no block, so those members
            ' do not appear in the statement. Within a block, LEVEL entries come first and MEMBER
            ' entries after them. ItemCount is reset for each block and decides whether an entry
            ' gets a leading comma.
            ItemCount = 0
            Dim MDX_PART_OLAP_LocalCube_ItemCountString_Subselect As String = ""
            Dim ThisIsFirstItem As Boolean = True
            Dim Level_Counter As Integer = 0
            MDX_PART_OLAP_LocalCube_Level_MEMBER_String = ""
            Dim PreviousHirName As String = ""
            Dim DoneHirNames As New List(Of String)
            ' Opens one DIMENSION block for each hierarchy that has levels in HAllLevels, even
            ' when its levels are not adjacent there.
            For Each ParserObj In HAllLevels
                If PreviousHirName = ParserObj.HierarchyUniqueName OrElse DoneHirNames.Contains(ParserObj.HierarchyUniqueName) Then
                Else
                    PreviousHirName = ParserObj.HierarchyUniqueName
                    DoneHirNames.Add(ParserObj.HierarchyUniqueName)
                    ' Level_Counter counts the blocks opened so far. From the second block on, a
                    ' comma line separates the new block from the previous closed one.
                    If Level_Counter = 0 Then
                        MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + ParserObj.HierarchyUniqueName + vbCrLf + line3tab + "("
                    Else
                        MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line3tab + vbCrLf + line3tab + ","
                        MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line3tab + "DIMENSION " + BaseCubeName + "." + ParserObj.HierarchyUniqueName + vbCrLf + line3tab + "("
                    End If
                    Level_Counter += 1
                    ItemCount = 0

                    Dim FilterComponentIsIn As Boolean = False
                    Dim FilterComponentObj As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserObject = Nothing
                    ' The first pass walks the filter list view rows in display order. Only rows
                    ' whose Tag is a level or member of the current hierarchy count, not a whole
                    ' hierarchy. A row is used only when its unique name matches an object in
                    ' HAllFilterItems. Every non-null Tag is assigned to IHierarchy before the
                    ' type check, so a Tag that does not implement it raises an exception and ends
                    ' in the handler.
                    For FilterItemIndex As Integer = 0 To Me.FilterDataSource.ListViewControl.Items.Count - 1
                        If Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag IsNot Nothing Then
                            Dim HierarchyObject As Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag
                            If Not TypeOf (Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag) Is Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                                If ParserObj.HierarchyUniqueName <> HierarchyObject.Heirarchy.UniqueName Then
                                    Continue For
                                End If
                                FilterComponentIsIn = False
                                FilterComponentObj = Nothing
                                For Each FilterParserObj In HAllFilterItems
                                    If FilterParserObj.UniqueName = HierarchyObject.UniqueName Then
                                        FilterComponentObj = FilterParserObj
                                        FilterComponentIsIn = True
                                        Exit For
                                    End If
                                Next
                                If FilterComponentIsIn = False Then
                                    Continue For
                                ElseIf HLevels.Contains(FilterComponentObj.LevelUniqueName) = False Then
                                    HLevels.Add(FilterComponentObj.LevelUniqueName)
                                    If ItemCount = 0 Then
                                        MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + "LEVEL " + Replace(FilterComponentObj.LevelUniqueName, FilterComponentObj.HierarchyUniqueName + ".", "")
                                    Else
                                        MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + ",LEVEL " + Replace(FilterComponentObj.LevelUniqueName, FilterComponentObj.HierarchyUniqueName + ".", "")
                                    End If
                                    ItemCount += 1
                                Else
                                End If
                            End If
                        End If
                    Next

                    ' The second pass over the same rows adds one MEMBER entry, using the member's
                    ' unique name, for each matching member row; level rows add nothing here. The
                    ' first pass already put every matching row's level into HLevels, so matching
                    ' rows reach the Else branch. That branch adds a comma unless ItemCount is 0,
                    ' then counts the entry.
                    For FilterItemIndex As Integer = 0 To Me.FilterDataSource.ListViewControl.Items.Count - 1
                        If Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag IsNot Nothing Then
                            Dim HierarchyObject As Connectors.MSOlap80.AdomdInterop.Server.IHierarchy = Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag
                            If Not TypeOf (Me.FilterDataSource.ListViewControl.Items(FilterItemIndex).Tag) Is Connectors.MSOlap80.AdomdInterop.Server.Heirarchy Then
                                If ParserObj.HierarchyUniqueName <> HierarchyObject.Heirarchy.UniqueName Then
                                    Continue For
                                End If
                                FilterComponentIsIn = False
                                FilterComponentObj = Nothing
                                For Each FilterParserObj In HAllFilterItems
                                    If FilterParserObj.UniqueName = HierarchyObject.UniqueName Then
                                        FilterComponentObj = FilterParserObj
                                        FilterComponentIsIn = True
                                        Exit For
                                    End If
                                Next
                                If FilterComponentIsIn = False Then
                                    Continue For
                                ElseIf HLevels.Contains(FilterComponentObj.LevelUniqueName) = False Then
                                    ' In this branch ItemCount is raised before the check, so an
                                    ' entry written here always gets a leading comma.
                                    ItemCount += 1
                                    If TypeOf (FilterComponentObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Member Then
                                        If ItemCount = 0 Then
                                            MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + "MEMBER " + CType(FilterComponentObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                                        Else
                                            MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + ",MEMBER " + CType(FilterComponentObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                                        End If
                                    End If
                                Else
                                    If TypeOf (FilterComponentObj.ServerObject) Is Connectors.MSOlap80.AdomdInterop.Server.Member Then
                                        If ItemCount = 0 Then
                                            MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + "MEMBER " + CType(FilterComponentObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                                        Else
                                            MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line4tab + ",MEMBER " + CType(FilterComponentObj.ServerObject, Connectors.MSOlap80.AdomdInterop.Server.Member).UniqueName
                                        End If
                                    End If
                                    ItemCount += 1
                                End If
                            End If
                        End If
                    Next
                    ' Closes the current DIMENSION block once both passes over the list view have
                    ' finished.
                    MDX_PART_OLAP_LocalCube_Level_MEMBER_String += vbCrLf + line3tab + vbCrLf + line3tab + ")"
                End If
            Next

            ' Each "]" in the inner cube name is doubled so the name stays inside its brackets;
            ' for example, A]B becomes [A]]B].
            LocalCubeString = "CREATE GLOBAL CUBE [" + Replace(InnerCubeName, "]", "]]") + "]"
            LocalCubeString += vbCrLf

            ' Each single quote in the storage path is doubled for the quoted literal; for
            ' example, a'b.cub becomes 'a''b.cub'.
            LocalCubeString += line2tab + "Storage '" + Replace(FileNameAndPath, "'", "''") + "'"
            LocalCubeString += vbCrLf
            LocalCubeString += line2tab + "FROM " + BaseCubeName
            LocalCubeString += vbCrLf
            LocalCubeString += line3tab + "("
            ' Sections are written in the order measures, rows, columns, ItemCountString. Each is
            ' followed by a comma line only when a later one of those four is non-empty, so none
            ' of them leaves a trailing comma. For example, one measure Amount and one row
            ' hierarchy [Product] of cube Sales give "(", "MEASURE [Sales].[Amount]", ",",
            ' "DIMENSION [Sales].[Product]" and ")".
            If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Measures) = False Then
                LocalCubeString += MDX_PART_OLAP_LocalCube_Measures
                LocalCubeString += vbCrLf
                If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Rows) = False Then
                    LocalCubeString += line3tab + ","
                ElseIf String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Columns) = False Then
                    LocalCubeString += line3tab + ","
                ElseIf String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_ItemCountString) = False Then
                    LocalCubeString += line3tab + ","
                End If
            End If

            ' The row section is followed by a comma line only when columns or the ItemCountString
            ' section follow it.
            If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Rows) = False Then
                LocalCubeString += MDX_PART_OLAP_LocalCube_Rows
                LocalCubeString += vbCrLf
                If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Columns) = False Then
                    LocalCubeString += line3tab + ","
                ElseIf String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_ItemCountString) = False Then
                    LocalCubeString += line3tab + ","
                End If
            End If

            If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Columns) = False Then
                LocalCubeString += MDX_PART_OLAP_LocalCube_Columns
                LocalCubeString += vbCrLf
                If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_ItemCountString) = False Then
                    LocalCubeString += line3tab + ","
                End If
            End If

            If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_ItemCountString) = False Then
                LocalCubeString += MDX_PART_OLAP_LocalCube_ItemCountString
            End If

            ' The LEVEL/MEMBER blocks are always preceded by a comma line, whether or not an
            ' earlier section was written.
            If String.IsNullOrEmpty(MDX_PART_OLAP_LocalCube_Level_MEMBER_String) = False Then
                LocalCubeString += vbCrLf
                LocalCubeString += line3tab + ","
                LocalCubeString += MDX_PART_OLAP_LocalCube_Level_MEMBER_String
                LocalCubeString += vbCrLf
            End If

            ' Closes the parenthesised list that follows the FROM clause.
            LocalCubeString += line3tab + ")"

        Catch ex As Exception
            ' On any failure, a fixed error message box is shown without the exception text. The
            ' function still returns LocalCubeString, which is empty if the failure came before
            ' the CREATE GLOBAL CUBE text was started.
            MessageBox.Show("Create Local Cube MDX - FormQueryResultSource",
                            "CubePlayer",
                            MessageBoxButtons.OK,
                            MessageBoxIcon.Error)
            Exit Try
        End Try

        Return LocalCubeString
    End Function

#End Region

#End Region

End Class
End Namespace
