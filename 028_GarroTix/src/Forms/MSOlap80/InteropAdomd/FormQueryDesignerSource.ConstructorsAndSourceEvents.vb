' Connects a query designer object to the dimension source panels and to the row, column, filter,
' measure and member property lists of a cube query form. The constructors store the designer. The
' cube view and compatibility properties read and write through it, then push the same values to
' the standard, time and measure dimension sources. The event handlers turn PropertyChanged
' notifications from the dimension sources, the member property source and the member property
' list into drops, clears, inner query edits and menu enabling. Many of those paths end by calling
' OnQueryDesignerDataSource with ClearAllItems for RowDataSource. The fields hold default query
' options, local cube editing state, tuple settings, pivot maps and cell property flags.
Imports System.ComponentModel
Imports System.Data.SqlTypes
Imports GarroTix.Controls
Imports GarroTix.Controls.MSOlap80
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Connectors.MSOlap80.AdomdInterop

Imports GarroTix.WinForms.Code
Imports GarroTix.WinForms


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region " General Cube Designer Data and Methods "

#Region " My Constructors "

    ''' <summary>
    ''' Unlike the overload below, this constructor does not assign mvarQueryDesigner. The cube view
    ''' and compatibility properties and the inner query handling all read through that field.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        mvarRecordChanges = False
    End Sub

    ''' <summary>
    ''' Stores the designer that SelectedCubeView, UseDimensionMeasureCompatibility and the
    ''' ShowInnerQuery case read from. Both constructors set mvarRecordChanges to False only after
    ''' InitializeComponent has run.
    ''' </summary>
    Public Sub New(ByRef MyQueryDesigner As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryDesigner)
        MyBase.New()
        'This call is required by the Windows Form Designer.
        InitializeComponent()
        'Add any initialization after the InitializeComponent() call
        mvarQueryDesigner = MyQueryDesigner
        mvarRecordChanges = False
    End Sub

#End Region

#Region " My Selected Cube View "

    ''' <summary>
    ''' Holds no state of its own: the getter returns the designer's current view, and the setter
    ''' writes to the designer before notifying the dimension sources.
    ''' </summary>
    Public Property SelectedCubeView() As Server.CubeView
        Get
            Return mvarQueryDesigner.SelectedCubeView
        End Get
        Set(ByVal Value As Server.CubeView)

            mvarQueryDesigner.SelectedCubeView = Value
            ' Runs after the designer has been updated, so the designer already holds the new view
            ' when the three dimension sources receive it.
            m_OnCubeViewChanged(New DimensionAllSource.CubeViewChangedEventArgs(Value))

        End Set
    End Property

    ''' <summary>
    ''' The setter writes the designer first and reapplies compatibility through
    ''' m_SetDimensionMeasureCompatibility. It then copies the value to the standard, time and
    ''' measure sources. The KPI and named set sources are not updated here.
    ''' </summary>
    Public Property UseDimensionMeasureCompatibility As Boolean
        Get
            Return mvarQueryDesigner.UseDimensionMeasureCompatibility
        End Get
        Set(ByVal Value As Boolean)
            mvarQueryDesigner.UseDimensionMeasureCompatibility = Value
            m_SetDimensionMeasureCompatibility()
            mvarStandardDimensionSource.UseDimensionMeasureCompatibility = Value
            mvarTimeDimensionSource.UseDimensionMeasureCompatibility = Value
            mvarMeasureDimensionSource.UseDimensionMeasureCompatibility = Value
        End Set
    End Property

    ''' <summary>
    ''' Gives the same cube view to each of the three dimension sources, then reapplies
    ''' dimension/measure compatibility for that view.
    ''' </summary>
    Private Sub m_OnCubeViewChanged(ByVal e As DimensionAllSource.CubeViewChangedEventArgs)

        mvarStandardDimensionSource.AddCubeView(e.CubeView)
        mvarTimeDimensionSource.AddCubeView(e.CubeView)
        mvarMeasureDimensionSource.AddCubeView(e.CubeView)

        m_SetDimensionMeasureCompatibility()

    End Sub

#End Region

#Region " Events "

    ''' <summary>
    ''' Shared handler for PropertyChanged on all five dimension sources. MyData is ByRef, so a case
    ''' can hand a value back to the raiser, as ShowInnerQuery does with MDX text. Cases with a
    ''' missing or wrongly typed MyData leave through Exit Select and do nothing.
    ''' </summary>
    Protected Overridable Sub OnQueryDesignerDimensionSource(ByVal MySender As QueryDesignerDimensionSource, ByVal MyProperty As QueryDesignerDimensionSource.PropertyEnum, ByRef MyData As Object) Handles mvarStandardDimensionSource.PropertyChanged, mvarTimeDimensionSource.PropertyChanged, mvarMeasureDimensionSource.PropertyChanged, mvarKPIDimensionSource.PropertyChanged, mvarNamedSetDimensionSource.PropertyChanged

        Select Case MyProperty

            Case QueryDesignerDimensionSource.PropertyEnum.DragDropOnRows
                If MyData Is Nothing Then Exit Select
                ' GetType Is compares exact types, so an object derived from ArrayList is ignored,
                ' just like any other type.
                If Not MyData.GetType Is GetType(ArrayList) Then Exit Select
                Me.RowDataSource.DropItemOnListView(CType(MyData, ArrayList), True)

            Case QueryDesignerDimensionSource.PropertyEnum.DragDropOnColumns
                If MyData Is Nothing Then Exit Select
                If Not MyData.GetType Is GetType(ArrayList) Then Exit Select
                Me.ColumnDataSource.DropItemOnListView(CType(MyData, ArrayList), True)

            Case QueryDesignerDimensionSource.PropertyEnum.DragDropOnFilters
                If MyData Is Nothing Then Exit Select
                If Not MyData.GetType Is GetType(ArrayList) Then Exit Select
                Me.FilterDataSource.DropItemOnListView(CType(MyData, ArrayList), True)

            ' After the base selection handling, hides the info panel. It then enables each
            ' results drop zone, keyed "rows", "columns", "filter" and "measures", from the
            ' AllowDragDrop flag of the matching list.
            Case QueryDesignerDimensionSource.PropertyEnum.ItemSelected
                Me.OnDimensionSourceItemSelected(MySender, MyData)

                CType(CubePlayerResultsTableSource, CubePlayerTableSource).InfoPanel_Hide()
                CType(CubePlayerResultsTableSource, CubePlayerTableSource).DropZone.Zones.Item("rows").Enabled = Me.RowDataSource.AllowDragDrop
                CType(CubePlayerResultsTableSource, CubePlayerTableSource).DropZone.Zones.Item("columns").Enabled = Me.ColumnDataSource.AllowDragDrop
                CType(CubePlayerResultsTableSource, CubePlayerTableSource).DropZone.Zones.Item("filter").Enabled = Me.FilterDataSource.AllowDragDrop
                CType(CubePlayerResultsTableSource, CubePlayerTableSource).DropZone.Zones.Item("measures").Enabled = Me.MeasureDataSource.AllowDragDrop


            ' Unlike the drag-drop cases, the insert cases pass MyData on with no null or type
            ' check.
            Case QueryDesignerDimensionSource.PropertyEnum.InsertMemberOnRows
                Me.RowDataSource.DropItemOnListView(MyData, True)
            Case QueryDesignerDimensionSource.PropertyEnum.InsertMemberOnColumns
                Me.ColumnDataSource.DropItemOnListView(MyData, True)

            Case QueryDesignerDimensionSource.PropertyEnum.InsertMeasureItem
                Me.MeasureDataSource.DropItemOnListView(MyData, True)
            Case QueryDesignerDimensionSource.PropertyEnum.InsertFilterItem
                Me.FilterDataSource.DropItemOnListView(MyData, True)

            Case QueryDesignerDimensionSource.PropertyEnum.InsertMemberPropertyItem
                ' The member property list is called with the single-argument form of
                ' DropItemOnListView.
                Me.MemberPropertyDataSource.DropItemOnListView(MyData)

            Case QueryDesignerDimensionSource.PropertyEnum.ShowProperty
                If MyData Is Nothing Then Exit Select
                Me.OnShowProperty(MyData)


            ' SetDynamicTimeFunctions has no action in this handler.
            Case QueryDesignerDimensionSource.PropertyEnum.SetDynamicTimeFunctions

            Case QueryDesignerDimensionSource.PropertyEnum.ClearColumns
                Me.ColumnDataSource.ClearAllItems(True)
            Case QueryDesignerDimensionSource.PropertyEnum.ClearMeasures
                Me.MeasureDataSource.ClearAllItems(True)
            Case QueryDesignerDimensionSource.PropertyEnum.ClearCriteria
                Me.FilterDataSource.ClearAllItems(True)
            Case QueryDesignerDimensionSource.PropertyEnum.ClearRows
                Me.RowDataSource.ClearAllItems(True)

            Case QueryDesignerDimensionSource.PropertyEnum.ClearMemberProperties
                Me.MemberPropertyDataSource.ClearAllItems(True)

            Case QueryDesignerDimensionSource.PropertyEnum.ShowKPIS
                If MyData Is Nothing Then Exit Select
                Me.OnShowKPIS(MyData)

            Case QueryDesignerDimensionSource.PropertyEnum.ExportToCatalog
                If MyData Is Nothing Then Exit Select
                Me.OnExportToCatalog(MyData)

            Case QueryDesignerDimensionSource.PropertyEnum.ExportToMasterCatalog
                If MyData Is Nothing Then Exit Select
                Me.OnExportToMasterCatalog(MyData)

            ' Returns its result through the ByRef MyData. An empty MDX command yields an empty
            ' string. Otherwise the parser extracts the inner query MDX for the designer's current
            ' cube name.
            Case QueryDesignerDimensionSource.PropertyEnum.ShowInnerQuery
                Dim MyMDXCommand As String = Me.QueryEditorSource.MdxCommand
                If MyMDXCommand = "" Then
                    MyData = ""
                    Exit Select
                End If
                Dim MyMDXWriter As New QueryContext.QueryMDXParser(MyMDXCommand)
                ' Reads mvarQueryDesigner.Cube, so the designer must have a cube at this point.
                MyMDXCommand = MyMDXWriter.GetInnerQueryMDXCommand(Me.mvarQueryDesigner.Cube.Name)
                MyData = MyMDXCommand

            ' Accepts only an object of exactly type CPInnerQuery and passes it on to the filter
            ' list to apply the change.
            Case QueryDesignerDimensionSource.PropertyEnum.ChangeInnerQuery

                If MyData Is Nothing Then Exit Select
                If Not MyData.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery) Then Exit Select

                Dim MyCPInnerQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = CType(MyData, Server.CPInnerQuery)

                Me.FilterDataSource.ChangeInnerQuery(MyCPInnerQuery)

            ' MyData is the tree node whose Tag holds the inner query. Removal runs in order: the
            ' filter list first, then the query's group, then the tree node. Each later step runs
            ' only if the earlier one reports success.
            Case QueryDesignerDimensionSource.PropertyEnum.DeleteInnerQuery

                If MyData Is Nothing Then Exit Select
                If Not MyData.GetType Is GetType(System.Windows.Forms.TreeNode) Then Exit Select

                Dim MyTreeNode As TreeNode = CType(MyData, TreeNode)
                If MyTreeNode.Tag Is Nothing Then Exit Select
                If Not MyTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery) Then Exit Select

                Dim MyCPInnerQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQuery = CType(MyTreeNode.Tag, Server.CPInnerQuery)

                If Not Me.FilterDataSource.DeleteInnerQuery(MyCPInnerQuery) Then Exit Select

                If MyCPInnerQuery.CPInnerQueryGroup.RemoveInnerQuery(MyCPInnerQuery) Then MyTreeNode.Remove()

                ' Runs whenever the filter list deletion succeeded, even if the group refused the
                ' removal and the tree node stayed.
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)

            ' Same order as DeleteInnerQuery, but one level up: the group is removed from its
            ' cube, and the node is removed only if the cube accepts.
            Case QueryDesignerDimensionSource.PropertyEnum.DeleteInnerQueryGroup

                If MyData Is Nothing Then Exit Select
                If Not MyData.GetType Is GetType(System.Windows.Forms.TreeNode) Then Exit Select

                Dim MyTreeNode As TreeNode = CType(MyData, TreeNode)
                If MyTreeNode.Tag Is Nothing Then Exit Select
                If Not MyTreeNode.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup) Then Exit Select

                Dim MyCPInnerQueryGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.CPInnerQueryGroup = CType(MyTreeNode.Tag, Server.CPInnerQueryGroup)

                If Not Me.FilterDataSource.DeleteInnerQueryGroup(MyCPInnerQueryGroup) Then Exit Select

                If MyCPInnerQueryGroup.Cube.RemoveInnerQueryGroup(MyCPInnerQueryGroup) Then MyTreeNode.Remove()

                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)

            Case QueryDesignerDimensionSource.PropertyEnum.ClearAllItems

                ' MyData must be non-null even though it is not passed on; the row refresh always
                ' uses Nothing.
                If MyData Is Nothing Then Exit Select

                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Empty overridable hook. The handler above calls it only with a non-null MyData.
    ''' </summary>
    Protected Overridable Sub OnShowKPIS(ByRef MyData As Object)
    End Sub

    ''' <summary>
    ''' Empty overridable hook, reached only with a non-null MyData.
    ''' </summary>
    Protected Overridable Sub OnExportToCatalog(ByRef MyData As Object)
    End Sub

    ''' <summary>
    ''' Empty overridable hook, reached only with a non-null MyData.
    ''' </summary>
    Protected Overridable Sub OnExportToMasterCatalog(ByRef MyData As Object)
    End Sub


    ''' <summary>
    ''' Handles the member property source. SelectPopupMenu first disables the standard dimension
    ''' source menus, then re-enables only the entries that fit the selected member property.
    ''' </summary>
    Protected Overridable Sub OnQueryDesignerMemberPropertySource(ByVal MySender As QueryDesignerMemberPropertySource, ByVal MyProperty As QueryDesignerMemberPropertySource.PropertyEnum, ByRef MyData As Object) Handles mvarMemberPropertyDimensionSource.PropertyChanged

        Select Case MyProperty
            Case QueryDesignerMemberPropertySource.PropertyEnum.DragDropOnRows

            Case QueryDesignerMemberPropertySource.PropertyEnum.SelectPopupMenu

                Dim myItemPresent As Boolean = False

                If Not Me.StandardDimensionSource Is Nothing Then
                    If Not Me.StandardDimensionSource.PopupMenu Is Nothing Then

                        If Not Me.StandardDimensionSource.menuSearchMembers Is Nothing Then
                            Me.StandardDimensionSource.menuSearchMembers.Enabled = False
                        End If
                        If Not Me.StandardDimensionSource.menuOlapAddToMemberProperties Is Nothing Then
                            Me.StandardDimensionSource.menuOlapAddToMemberProperties.Enabled = False
                            Me.SetRowColumnFilterMenu(Me.StandardDimensionSource, False, False, False, Nothing)
                        End If
                        If Not Me.StandardDimensionSource.menuOlapAddMembers Is Nothing Then
                            Me.StandardDimensionSource.menuOlapAddMembers.Enabled = False
                        End If
                        If Not Me.StandardDimensionSource.menuRefresh Is Nothing Then
                            Me.StandardDimensionSource.menuRefresh.Enabled = False
                        End If

                        If Not Me.StandardDimensionSource.menuProperties Is Nothing Then
                            Me.StandardDimensionSource.menuProperties.Enabled = False
                        End If

                        If Not Me.StandardDimensionSource.menuEdit Is Nothing Then
                            Me.StandardDimensionSource.menuEdit.Enabled = False
                        End If

                        If Not Me.StandardDimensionSource.menuDelete Is Nothing Then
                            Me.StandardDimensionSource.menuDelete.Enabled = False
                        End If

                        If Not Me.StandardDimensionSource.menuCreateCalculatedMember Is Nothing Then
                            Me.StandardDimensionSource.menuCreateCalculatedMember.Enabled = False
                        End If

                        If Not Me.StandardDimensionSource.menuCreateCalculatedSet Is Nothing Then
                            Me.StandardDimensionSource.menuCreateCalculatedSet.Enabled = False
                        End If

                        Me.StandardDimensionSource.menuOlapAddToMeasures.Enabled = False
                        Me.StandardDimensionSource.menuOlapAddToMeasures.Tag = Nothing
                    End If
                End If

                ' Drag is turned off before MyData is checked. A null or non-ParserMemberProperty
                ' selection therefore leaves dragging and the menus disabled.
                MySender.AllowDrag = False
                Me.mvarMemberPropertyDataSource.AllowDragDrop = False

                If MyData Is Nothing Then Exit Select
                ' Exact type match: only ParserMemberProperty itself reaches the checks below.
                If Not MyData.GetType Is GetType(Parser.ParserMemberProperty) Then Exit Select

                myItemPresent = Me.mvarMemberPropertyDataSource.IsItemPresent(CType(MyData, Parser.ParserMemberProperty))
                ' An item already in the member property list cannot be added again. It can still
                ' show its properties, and it can be added as a measure when it maps to one that
                ' is not already in the measure list.
                If myItemPresent Then
                    MySender.AllowDrag = False
                    Me.mvarMemberPropertyDataSource.AllowDragDrop = False
                    Me.StandardDimensionSource.menuOlapAddToMemberProperties.Enabled = False
                    Me.StandardDimensionSource.menuOlapAddToMemberProperties.Tag = Nothing
                    Me.StandardDimensionSource.menuProperties.Enabled = True
                    Me.StandardDimensionSource.menuProperties.Tag = MyData

                    Dim MyMeasure As Server.Measure = Nothing
                    MyMeasure = CType(MyData, Parser.ParserMemberProperty).GetMeasure
                    ' A property that is already listed offers Add to Measures only when it maps
                    ' to a measure that the measure list does not yet hold.
                    If Not (MyMeasure Is Nothing) AndAlso Not Me.mvarMeasureDataSource.IsMeasureItemPresent(CType(MyData, Parser.ParserMemberProperty)) Then
                        Me.StandardDimensionSource.menuOlapAddToMeasures.Enabled = True
                        Me.StandardDimensionSource.menuOlapAddToMeasures.Tag = MyMeasure
                    End If
                Else
                    ' The property is not yet listed, so it may be dragged or added, and its
                    ' properties may be shown. Add to Measures is reset here and decided by the
                    ' block below.
                    MySender.AllowDrag = True
                    Me.mvarMemberPropertyDataSource.AllowDragDrop = True
                    Me.StandardDimensionSource.menuOlapAddToMemberProperties.Enabled = True
                    Me.StandardDimensionSource.menuOlapAddToMemberProperties.Tag = MyData

                    Me.StandardDimensionSource.menuProperties.Enabled = True
                    Me.StandardDimensionSource.menuProperties.Tag = MyData

                    Me.StandardDimensionSource.menuOlapAddToMeasures.Enabled = False
                    Me.StandardDimensionSource.menuOlapAddToMeasures.Tag = Nothing
                End If

                ' Reached only for a property not yet in the member property list. For example, if
                ' GetMeasure returns measure M and M is absent from the measure list, Add to
                ' Measures becomes enabled with Tag M. If M is already listed, the menu stays as
                ' the Else branch left it, disabled with no Tag.
                If Not myItemPresent Then
                    myItemPresent = Me.mvarMeasureDataSource.IsMeasureItemPresent(CType(MyData, Parser.ParserMemberProperty))
                    If Not myItemPresent Then
                        Dim MyMeasure As Server.Measure = Nothing
                        MyMeasure = CType(MyData, Parser.ParserMemberProperty).GetMeasure
                        If Not (MyMeasure Is Nothing) Then
                            Me.StandardDimensionSource.menuOlapAddToMeasures.Enabled = True
                            Me.StandardDimensionSource.menuOlapAddToMeasures.Tag = MyMeasure
                        End If
                    End If
                End If

            Case QueryDesignerMemberPropertySource.PropertyEnum.ShowProperty
                If MyData Is Nothing Then Exit Select
                Me.OnShowProperty(MyData)

            Case QueryDesignerMemberPropertySource.PropertyEnum.ItemSelected

            Case Else

        End Select

    End Sub

    ''' <summary>
    ''' Every drop, insert, delete, popup select and popup set, and every clear on the member
    ''' property list, triggers the same row ClearAllItems notification, whichever axis the event
    ''' names. UnsetPopupMenu, ItemSelected and values not listed here do nothing.
    ''' </summary>
    Protected Overridable Sub OnQueryDesignerMemberPropertyDataSource(ByVal MySender As QueryDesignerMemberPropertyDataSource, ByVal MyProperty As QueryDesignerMemberPropertyDataSource.PropertyEnum, ByRef MyData As Object) Handles mvarMemberPropertyDataSource.PropertyChanged
        Select Case MyProperty
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.DragDropOnRows
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.DragDropOnColumns
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.DragDropOnFilters
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.InsertItem
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.DeleteItem
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.SelectPopupMenu
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.SetPopupMenu
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.UnsetPopupMenu

            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.ShowProperty
                If MyData Is Nothing Then Exit Select
                Me.OnShowProperty(MyData)
            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.ItemSelected

            Case QueryDesignerMemberPropertyDataSource.PropertyEnum.ClearAllItems
                Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ClearAllItems, Nothing)
        End Select
    End Sub

    ''' <summary>
    ''' Builds a function name that no entry in the sender's ParserFunctions uses, comparing
    ''' case-insensitively. With no sender, a Nothing collection or an empty collection, it returns
    ''' MyFunctionName with "_1" appended.
    ''' </summary>
    Private Function GetFunctionName(ByRef MySender As QueryDesignerFunctionSelector, ByVal MyFunctionName As String) As String
        Dim j As Integer
        Dim myParserFunction As GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction
        Dim myFunctionDefault As String
        Dim myFound As Boolean

        myFunctionDefault = MyFunctionName & "_" & "1"
        If MySender Is Nothing Then
            Return myFunctionDefault
        End If

        If MySender.ParserFunctions Is Nothing Then
            Return myFunctionDefault
        End If

        If MySender.ParserFunctions.Count <= 0 Then
            Return myFunctionDefault
        End If

        ' Tries suffixes 1 to 100000, with a space between the underscore and the number. For
        ' example, with "Calc_ 1" and "calc_ 2" already present, j=1 and j=2 both match, and j=3
        ' returns "Calc_ 3".
        For j = 1 To 100000
            myFunctionDefault = MyFunctionName & "_" & " " & j.ToString
            myFound = True

            ' myFound starts True and flips to False on the first matching name. The inner loop
            ' then exits, and the outer loop moves on to the next suffix.
            For Each myParserFunction In MySender.ParserFunctions
                If myParserFunction.FunctionItemName.ToUpper.Equals(myFunctionDefault.ToUpper) Then
                    myFound = False
                    Exit For
                End If
            Next

            If myFound Then
                Return myFunctionDefault
            End If
        Next

        ' Reached only if all 100000 suffixed names are taken; the bare name is returned then.
        myFunctionDefault = MyFunctionName

        Return myFunctionDefault
    End Function


#End Region


#End Region


#Region " Query Designer Objects "
    Private mvarLastTab As String = "RTDesigner"
    ''' <summary>
    ''' Default query options: measures go on columns rather than rows, empty rows and columns are
    ''' discarded, and automatic execution is on. The remaining flags start off.
    ''' </summary>
    Protected mvarIsMeasureInColumn As Boolean = True
    Protected mvarIsMeasureInRow As Boolean = False
    Protected mvarIsDiscardEmptyRows As Boolean = True
    Protected mvarIsDiscardEmptyColumns As Boolean = True
    Protected mvarIsDistinctMembers As Boolean = False
    Protected mvarIsAutoExecution As Boolean = True
    Protected mvarIsNonEmptyCrossJoin As Boolean = False
    Protected mvarIsGenerateOnColumn As Boolean = False
    Protected mvarIsGenerateOnRow As Boolean = False
    Protected mvarIsShortNames As Boolean = False
    Protected mvarIsAllMembers As Boolean = False
    Protected mvarIsUseCellProperties As Boolean = False


    ''' <summary>
    ''' Text settings start as empty strings, and the table layout and MG flags start False.
    ''' </summary>
    Protected mvarMeasurePosition As String = ""
    Protected mvarAkString As String = ""
    Protected mvarIsAkBool As Boolean = False
    Protected mvarIsPivotTable As Boolean = False
    Protected mvarIsMixedTable As Boolean = False
    Protected mvarIsMGDefault As Boolean = False
#End Region

#Region " Try not to use "
    '' Must not use these
    Private BlockMeasurePositionExecution As Boolean = False
    Private CELL_PROPERTIES_FLAG As Boolean = False

#End Region

#Region " Local Cube Editing "


    ''' <summary>
    ''' A class-level Dim is Private in Visual Basic. Of the local cube fields, only
    ''' LOCAL_CUBE_DO_EDIT is visible outside this class.
    ''' </summary>
    Dim LOCAL_CUBE_NAME As String = "Cube_Name"
    Dim LOCAL_CUBE_PATH As String = "File_Path"
    Dim LOCAL_CUBE_FILE_NAME As String = "File_Name"
    Dim LOCAL_CUBE_MDX As String = ""
    Dim IsItEditLocalCube As Boolean = False
    Public LOCAL_CUBE_DO_EDIT As Boolean = False

    ''' <summary>
    ''' The measure check and the error flag with its message text all start cleared.
    ''' </summary>
    Dim LOCAL_CUBE_Do_we_have_Measures As Boolean = False
    Private LOCAL_CUBE_MDX_HAS_ERRORS_String As String = ""
    Private LOCAL_CUBE_MDX_HAS_ERRORS As Boolean = False

#End Region

#Region " Tuples"
    ''' <summary>
    ''' By default, tuples are used for rows but not for columns.
    ''' </summary>
    Private mvarUseTuplesInRows As Boolean = True
    Private mvarUseTuplesInCols As Boolean = False

#End Region


#Region " PivotH Map "
    ''' <summary>
    ''' Three-level maps: a string key leads to a dictionary of string keys, each holding a
    ''' string-to-string dictionary. Both maps are created with the form, so they start empty rather
    ''' than Nothing.
    ''' </summary>
    Public PivotHrows As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))
    Public PivotHcolumns As New Dictionary(Of String, Dictionary(Of String, Dictionary(Of String, String)))

#End Region


#Region " CellDefinitionProperties "

    ''' <summary>
    ''' Every cell property flag starts True, from VALUE through FONT_FLAGS.
    ''' </summary>
    Protected mvarVALUE As Boolean = True
    Protected mvarFORMATTED_VALUE As Boolean = True
    Protected mvarCELL_ORDINAL As Boolean = True
    Protected mvarFORMAT_STRING As Boolean = True
    Protected mvarSOLVE_ORDER As Boolean = True
    Protected mvarCELL_EVALUATION_LIST As Boolean = True
    Protected mvarNON_EMPTY_BEHAVIOR As Boolean = True
    Protected mvarBACK_COLOR As Boolean = True
    Protected mvarFORE_COLOR As Boolean = True
    Protected mvarFONT_SIZE As Boolean = True
    Protected mvarFONT_FLAGS As Boolean = True

    Private mvarMeasuresHUn As String = ""


#End Region

End Class
End Namespace
