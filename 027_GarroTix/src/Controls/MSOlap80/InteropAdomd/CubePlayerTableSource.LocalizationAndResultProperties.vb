' Relabels the cube player's table context menus for a chosen language, switches the table's
' results display between subtotal, average and rank modes, exposes the grid, style and result
' objects through IQueryGridSyle, and handles drill-down-by-level menu clicks. Setting
' SelectedLanguage picks a culture and then calls ResetLocalization, which pushes that culture
' into the localized resources before reading each menu caption. The results-mode handlers keep
' mvarResultsMode and the style's QueryTableResultsMode in step, then rebuild or refresh the grid.
' The drill handler reads the clicked member from a menu item's Tag and builds drill MDX from
' either the live result or a stored base MDX. It then either forwards the command to the designer
' or records a query history entry and executes the MDX.
Imports GarroTix.Connectors.MSOlap80.Constants
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext
Imports System.Globalization
Imports System.ComponentModel
Imports C1.Win.C1Preview
Imports C1.C1Preview

Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Common.Tooltips
Imports GarroTix.Controls.Connectors.AdomdPivotGrid
Imports GarroTix.Controls.ControlBase.GarroTixControlBase

Namespace Controls.MSOlap80.InteropAdomd
Partial Public Class CubePlayerTableSource
    Inherits CubePlayerBaseSource
    Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle

    ''' <summary>
    ''' Refreshes the Text of the context menu items from CubePlayerLocalization using mvarCulture;
    ''' the SelectedLanguage setter calls it after the culture changes. Any exception is swallowed,
    ''' so if one assignment throws, the items after it keep their earlier text.
    ''' </summary>
    Public Overrides Sub ResetLocalization()
        Try
            ' A Nothing culture falls back to a default, so the resource lookup below always has a
            ' culture to use.
            If mvarCulture Is Nothing Then
                mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
            End If
            ' The resource culture is set first because each property read below resolves its
            ' string for this culture; moving this line after the assignments would label the
            ' menus in the previous language.
            My.Resources.CubePlayerLocalization.Culture = mvarCulture

            Me.menuCopyAndPaste.Text = My.Resources.CubePlayerLocalization.Z0071_COPY_AND_PASTE
            Me.menuOrganizeDimensions.Text = My.Resources.CubePlayerLocalization.Z0071_ORGANIZE_DIMENSIONS
            Me.menuOrganize.Text = My.Resources.CubePlayerLocalization.Z0071_ORGANIZE
            Me.menuMemberProperties.Text = My.Resources.CubePlayerLocalization.Z0006_MEMBER_PROPERTIES
            Me.menuInternalDrillDownMember.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_MEMBER
            Me.menuInternalDrillDownLevel.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_LEVEL
            Me.menuInternalDrillDownSet.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_DOWN_SET
            Me.menuInternalDrillUpMember.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_MEMBER
            Me.menuInternalDrillUpSet.Text = My.Resources.CubePlayerLocalization.MENU_INTERNAL_DRILL_UP_SET
            Me.menuDrillDownCell.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_CELL
            Me.menuDrillDownSet.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_SET
            Me.menuDrillDownLevel.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL
            Me.menuDrillDownLevelExtended.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_LEVEL_EXTENDED
            Me.menuDrillDownMember.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER
            Me.menuDrillDownMemberExtended.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_DOWN_MEMBER_EXTENDED
            Me.menuDrillUpCell.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_CELL
            Me.menuDrillUpSet.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_SET
            Me.menuDrillUpMember.Text = My.Resources.CubePlayerLocalization.MENU_DRILL_UP_MEMBER
            Me.menuFilter.Text = My.Resources.CubePlayerLocalization.MENU_FILTER
            Me.menuIsolate.Text = My.Resources.CubePlayerLocalization.MENU_ISOLATE
            Me.menuAddRemoveMembers.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_REMOVE_OBJECTS
            Me.menuAddDimension.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_ADD_CUBE_DIMENSIONS
            Me.menuTableChangeAxis.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_CHANGE_AXIS
            Me.menuCopySpecial.Text = My.Resources.CubePlayerLocalization.ELEMENT_COPY_MEMBER
            Me.menuCreateMeasure.Text = My.Resources.CubePlayerLocalization.POPUP_MENU_CREATE_MEASURE
            Me.MenuPasteMember.Text = My.Resources.CubePlayerLocalization.ELEMENT_PASTE_MEMBER
            Me.menuAddFilter.Text = My.Resources.CubePlayerLocalization.MENU_ADD_FILTER
            Me.menuRemoveFilter.Text = My.Resources.CubePlayerLocalization.MENU_REMOVE_FILTER
            Me.menuOrganizeMembers.Text = My.Resources.CubePlayerLocalization.MENU_ORGANIZE_MEMBERS
            MenuExceptions.Text = My.Resources.CubePlayerLocalization.MENU_TABLE_DEFINE_EXCEPTIONS
            MenuReplaceDimension.Text = My.Resources.CubePlayerLocalization.Z0006_REPLACE_DIMENSION
            MenuPushDimensionToFilter.Text = My.Resources.CubePlayerLocalization.Z0006_PUSH_TO_FILTER
            MenuReplaceDimensionOnly.Text = My.Resources.CubePlayerLocalization.Z00014_REPLACE_DIMENZ0014_REPLACE_DIMENSIONSION_ONLY
            MenuMoveToAnotherAxis.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ANOTHER_AXIS
            MenuHandleNONEMPTY.Text = My.Resources.CubePlayerLocalization.Z0009_MOVE_DIMENSION_TO_ANOTHER_AXIS
            MenuCellProperties.Text = My.Resources.CubePlayerLocalization.Z0058_CELL_PROPERTIES

        Catch ex As Exception

        End Try
    End Sub

#Region " mvarSelectedLanguage "
    ''' <summary>
    ''' The getter returns mvarSelectedLanguage. The setter only does work when the value actually
    ''' changes, so assigning German twice in a row rebuilds the labels once.
    ''' </summary>
    Public Overrides Property SelectedLanguage() As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum
        Get
            Return mvarSelectedLanguage
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.Constants.LanguageEnum)
            If mvarSelectedLanguage <> Value Then
                mvarSelectedLanguage = Value

                ' Ensures a culture exists even when the selected value matches none of the cases
                ' below, since an unmatched value leaves mvarCulture unchanged.
                If mvarCulture Is Nothing Then
                    mvarCulture = System.Globalization.CultureInfo.CurrentCulture
                    mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                End If

                ' Each listed language maps to a specific culture name, for example French to
                ' fr-FR. English reuses the same culture as the Nothing fallback above.
                Select Case mvarSelectedLanguage
                    Case LanguageEnum.English
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
                    Case LanguageEnum.Croatian
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("hr-HR")
                    Case LanguageEnum.French
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("fr-FR")
                    Case LanguageEnum.German
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("de-DE")
                    Case LanguageEnum.Spanish
                        mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("es-ES")
                End Select

                ' Relabel the menus now that mvarCulture holds the new culture.
                Call Me.ResetLocalization()
            End If
        End Set
    End Property
#End Region  'mvarSelectedLanguage

#Region "Table Stylle"

#End Region

#Region "Table Results Mode"
#Region "mvarResultsMode"

#End Region  'mvarResultsMode

    ''' <summary>
    ''' Switches the grid to normal-plus-subtotal display. Work is done when the mode differs or
    ''' when IsOrWasSubTotalView reports a subtotal view, so re-selecting the same mode from a
    ''' subtotal state still rebuilds; otherwise IfIamTheSameView handles the click.
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayNormalSubTotal(ByVal sender As Object, ByVal e As System.EventArgs)
        If (mvarResultsMode <> QueryContext.GridResultsModeEnum.NormalPlusSubTotal OrElse IsOrWasSubTotalView()) Then
            ' Row and column number strips are removed before the layout changes. Only this
            ' handler removes them; the average and rank handlers do not.
            If QueryTableResult IsNot Nothing AndAlso QueryTableResult.DoIHaveRowNumbers Then OnMenu_RowNumbersRemove(Me, Nothing)
            If QueryTableResult IsNot Nothing AndAlso QueryTableResult.DoIHaveColNumbers Then OnMenu_ColNumbersRemove(Me, Nothing)
            ' Coming from ShowALL, the subtotal rows are added onto the grid already shown, and
            ' the result's table view string is updated too. Any other starting mode goes through
            ' the rebuild in the Else branch.
            If (mvarResultsMode = QueryContext.GridResultsModeEnum.ShowALL) Then
                mvarResultsMode = QueryContext.GridResultsModeEnum.NormalPlusSubTotal
                mvarIQueryTableStyle.QueryTableResultsMode = QueryContext.GridResultsModeEnum.NormalPlusSubTotal
                If QueryTableResult IsNot Nothing Then QueryTableResult.SetTableViewQTR(QueryContext.GridResultsModeEnum.NormalPlusSubTotal.ToString)
                If Not mvarQueryTableResult Is Nothing Then
                    ' QueryTableResultsMode is raised before the grid is redrawn and
                    ' NormalPlusSubTotalChange after it. Column widths are fixed last so they
                    ' match the redrawn grid.
                    OnPropertyChanged(PropertyEnum.QueryTableResultsMode, Nothing)
                    mvarQueryTableResult.ShowQueryResultsSubTotals_test(GridQueryResults, GridQueryResults, 0, 0)
                    OnPropertyChanged(PropertyEnum.NormalPlusSubTotalChange, Nothing)
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                End If
            Else
                mvarResultsMode = QueryContext.GridResultsModeEnum.NormalPlusSubTotal
                mvarIQueryTableStyle.QueryTableResultsMode = QueryContext.GridResultsModeEnum.NormalPlusSubTotal
                If Not mvarQueryTableResult Is Nothing Then
                    OnPropertyChanged(PropertyEnum.QueryTableResultsMode, Nothing)

                    ' If the result is, or previously was, in subtotal view, the whole cell set is
                    ' redisplayed. Otherwise SetTableResultsMode reworks the existing grid, using
                    ' both KPI image lists for the icons.
                    If mvarQueryTableResult.IsNormalPlusSubTotalView Or mvarQueryTableResult.IsNormalPlusSubTotalView_PreviousView Then
                        DisplayCellSet(True)
                    Else
                        mvarQueryTableResult.SetTableResultsMode(GridQueryResults, QueryContext.GridResultsModeEnum.NormalPlusSubTotal, ImageList16KPI, ImageList32KPI)
                    End If

                    OnPropertyChanged(PropertyEnum.NormalPlusSubTotalChange, Nothing)
                    SetTableExtendedTableProperties_SetFixColumnWidth(True)
                End If
            End If
        Else
            Call IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Switches to average display. The field and the style's mode are set before
    ''' IfIamDifferentView runs, so that call sees the new mode. Re-selecting Average while
    ''' IsOrWasSubTotalView is true still counts as a change.
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayAverage(ByVal sender As Object, ByVal e As System.EventArgs)
        If (mvarResultsMode <> QueryContext.GridResultsModeEnum.Average) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = QueryContext.GridResultsModeEnum.Average
            mvarIQueryTableStyle.QueryTableResultsMode = QueryContext.GridResultsModeEnum.Average
            Call IfIamDifferentView()
        Else
            Call IfIamTheSameView()
        End If
    End Sub

    ''' <summary>
    ''' Follows the same pattern as the average handler, for rank display.
    ''' </summary>
    Public Overridable Sub OnMenuTableResultsDisplayRank(ByVal sender As Object, ByVal e As System.EventArgs)
        If (mvarResultsMode <> QueryContext.GridResultsModeEnum.Rank) OrElse IsOrWasSubTotalView() Then
            mvarResultsMode = QueryContext.GridResultsModeEnum.Rank
            mvarIQueryTableStyle.QueryTableResultsMode = QueryContext.GridResultsModeEnum.Rank
            Call IfIamDifferentView()
        Else
            Call IfIamTheSameView()
        End If
    End Sub

#End Region 'Table Results Mode int

#Region "IQueryGridSyle Members"

    ''' <summary>
    ''' Hands the results grid, GridQueryResults, to consumers of IQueryGridSyle.
    ''' </summary>
    Public ReadOnly Property GridQueryControl() As C1.Win.C1FlexGrid.C1FlexGrid Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.GridQueryControl
        Get
            Return GridQueryResults
        End Get
    End Property


    ''' <summary>
    ''' The style object also serves as a keyed store: the drill handler reads and writes
    ''' "TableOperationsBaseMDX" and reads "TableOperationsQueryMeasures" through it.
    ''' </summary>
    Public ReadOnly Property IQueryTableStyle() As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.IQueryTableStyle Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.IQueryTableStyle
        Get
            Return mvarIQueryTableStyle
        End Get
    End Property

    ''' <summary>
    ''' Interface accessor for the current result. newQueryTableResult reads and writes
    ''' mvarQueryTableResult, so whether or not TestingMod_SumAndAverage is set, the getter returns
    ''' the value held in mvarmvarQueryTableResult, and the setter writes that same field.
    ''' </summary>
    Public Property QueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.QueryTableResult
        Get

            If TestingMod_SumAndAverage _
                AndAlso newQueryTableResult IsNot Nothing Then
                Return newQueryTableResult
            End If

            Return mvarQueryTableResult

        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
            mvarQueryTableResult = Value
        End Set
    End Property

    ''' <summary>
    ''' Property wrapper over mvarmvarQueryTableResult; the other result properties here all read
    ''' and write through it.
    ''' </summary>
    Public Property mvarQueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return mvarmvarQueryTableResult
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
            mvarmvarQueryTableResult = value
        End Set
    End Property

    ''' <summary>
    ''' Reading or assigning this property touches the same backing field as mvarQueryTableResult.
    ''' </summary>
    Public Property newQueryTableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult
        Get
            Return mvarQueryTableResult
        End Get
        Set(ByVal value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
            mvarQueryTableResult = value

        End Set
    End Property

    ''' <summary>
    ''' Exposes the result as ITableResult. The setter casts with CType, so assigning an
    ''' ITableResult that is not a QueryTableResult throws InvalidCastException, while Nothing is
    ''' stored as Nothing.
    ''' </summary>
    Public Property TableResult() As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult Implements GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.IQueryGridSyle.TableResult
        Get
            Return CType(mvarQueryTableResult, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult)
        End Get
        Set(ByVal Value As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.ITableResult)
            mvarQueryTableResult = CType(Value, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult)
        End Set
    End Property

#End Region

#Region "Private Members"

#End Region

    ''' <summary>
    ''' Handles a drill-down-by-level menu click. It finds the clicked member and its axis from the
    ''' Tag of the item or its owner. It then either forwards a "DDLevel" command to the designer,
    ''' or builds drill MDX, records a QueryHistory entry and executes it through LetsExecute.
    ''' </summary>
    Protected Overrides Sub DrillDownLevelMenuClicked(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender Is Nothing Then
            Exit Sub
        End If

        ' This is an exact type comparison, so only a ToolStripMenuItem itself passes, not a type
        ' derived from it.
        If sender.GetType IsNot GetType(System.Windows.Forms.ToolStripMenuItem) Then
            Exit Sub
        End If

        Dim NewMDX As String = ""

        ' check if this is drilldown or drillhierarchy
        Dim menuX As System.Windows.Forms.ToolStripMenuItem = CType(sender, System.Windows.Forms.ToolStripMenuItem)
        ' An item without a Tag carries no member to drill, so the click is ignored.
        If menuX Is Nothing Then Exit Sub
        If menuX.Tag Is Nothing Then Exit Sub


        Dim miLoc As String = "(-) "
        Dim IsPlus As Boolean = False


        Dim isHarray As Boolean = False
        ' The caption prefix selects the variant: "(+)" sets IsPlus, "(H)" sets isHarray, and any
        ' other caption leaves both False. Both flags reach the new MDX engine for AdomdClient
        ' members, and isHarray also turns the designer code "10" into "10H".
        If menuX.Text.StartsWith("(+)") Then
            IsPlus = True
            miLoc = "(+) "
        Else
            If menuX.Text.StartsWith("(H)") Then
                IsPlus = False
                miLoc = "(H) "
                isHarray = True
            End If
        End If

        Dim sAxis As String = ""
        Dim sUniqueName As String = ""
        Dim oLastClickedLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level = Nothing

        Dim qtrQuery As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult

        Dim basemdx As String
        ' When table operations exist and a base MDX is stored, drilling starts from a fresh
        ' result built on that base MDX and the current row and column hierarchies. The operations
        ' list and display mode are carried over; otherwise the live result is used as is. The
        ' stored base is the MDX saved before AdditionalRowsAndColumnsCalculation at the end of
        ' this method.
        If QueryTableResult.TableOperationsList.Count > 0 _
AndAlso Not String.IsNullOrEmpty(IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")) Then
            basemdx = IQueryTableStyle.GetValue(Of String)("TableOperationsBaseMDX")
            qtrQuery = New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableResult(QueryTableResult.SelectedCube,
                                                                                                      basemdx,
                                                                                                      QueryTableResult.CPRowQueryHierarchies,
                                                                                                      QueryTableResult.CPColumnQueryHierarchies,
                                                                                                      False)

            qtrQuery.TableOperationsList = QueryTableResult.TableOperationsList
            qtrQuery.DisplayMode = QueryTableResult.DisplayMode

            Try

                Dim savedMeasures As String = IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")

                ' Copies each measure whose caption contains neither SUMA_STRING nor AVG_STRING.
                ' For example, with three measures of which one caption contains AVG_STRING, two
                ' are added. An exception during the copy is swallowed and keeps whichever
                ' measures were already added.
                For Each qmSub As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryMeasure In QueryTableResult.QueryMeasures

                    If Not qmSub.MeasureCaption.Contains(SUMA_STRING) _
                        AndAlso Not qmSub.MeasureCaption.Contains(AVG_STRING) Then

                        qtrQuery.QueryMeasures.Add(qmSub)
                    End If

                Next
            Catch ex As Exception
            End Try

        Else
            qtrQuery = QueryTableResult
        End If


        ' Member details come from the owner item's Tag when it has one, otherwise from this
        ' item's Tag. The MDX-building branch further down always reads this item's own Tag.
        If menuX.OwnerItem IsNot Nothing AndAlso menuX.OwnerItem.Tag IsNot Nothing Then

            ' Type tests use exact GetType equality. A Tag of a derived or other type matches
            ' neither branch and leaves sAxis, sUniqueName and oLastClickedLevel at their initial
            ' values.
            Select Case menuX.OwnerItem.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                Case True
                    Dim tpM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                    tpM = CType(menuX.OwnerItem.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    sUniqueName = tpM.UniqueName

                    ' Rows maps to "Row" and Cols to "Col"; any other axis leaves sAxis empty.
                    Select Case tpM.TableAxisIndex
                        Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Rows
                            sAxis = "Row"
                        Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Cols
                            sAxis = "Col"

                    End Select
                    ' oLastClickedLevel becomes the level below the clicked member's level. If the
                    ' member is not found, or reading NextLevel fails, the handler ends. An
                    ' exception from MemberFromUniqueName itself is caught by the outer Try, and
                    ' processing continues with oLastClickedLevel still Nothing.
                    Try
                        Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = mvarCurrentCube.MemberFromUniqueName(tpM.UniqueName)
                        If m IsNot Nothing Then
                            Try
                                oLastClickedLevel = m.Level.NextLevel
                            Catch ex As Exception
                                Exit Sub
                            End Try
                        Else
                            Exit Sub
                        End If
                    Catch ex As Exception
                    End Try


                Case False
                    ' AdomdClient members are placed on an axis through GetTableAxisIndex. Unlike
                    ' the branch above, this one has no outer Try, so an exception from
                    ' MemberFromUniqueName leaves the handler.
                    Select Case menuX.OwnerItem.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Case True
                            Dim tpM As Microsoft.AnalysisServices.AdomdClient.Member
                            tpM = CType(menuX.OwnerItem.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                            sUniqueName = tpM.UniqueName
                            Select Case Me.GetTableAxisIndex(tpM)
                                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Rows
                                    sAxis = "Row"
                                Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Cols
                                    sAxis = "Col"

                            End Select
                            Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = mvarCurrentCube.MemberFromUniqueName(tpM.UniqueName)
                            If m IsNot Nothing Then
                                Try
                                    oLastClickedLevel = m.Level.NextLevel
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            Else
                                Exit Sub
                            End If

                        Case False
                    End Select

            End Select
        Else
            ' Without an owner Tag, the same details are read from this item's Tag under the same
            ' rules.
            If menuX IsNot Nothing AndAlso menuX.Tag IsNot Nothing Then

                Select Case menuX.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                    Case True
                        Dim tpM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                        tpM = CType(menuX.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                        sUniqueName = tpM.UniqueName

                        Select Case tpM.TableAxisIndex
                            Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Rows
                                sAxis = "Row"
                            Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Cols
                                sAxis = "Col"

                        End Select
                        Try
                            Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = mvarCurrentCube.MemberFromUniqueName(tpM.UniqueName)
                            If m IsNot Nothing Then
                                Try
                                    oLastClickedLevel = m.Level.NextLevel
                                Catch ex As Exception
                                    Exit Sub
                                End Try
                            Else
                                Exit Sub
                            End If
                        Catch ex As Exception
                        End Try


                    Case False
                        Select Case menuX.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                            Case True
                                Dim tpM As Microsoft.AnalysisServices.AdomdClient.Member
                                tpM = CType(menuX.Tag, Microsoft.AnalysisServices.AdomdClient.Member)
                                sUniqueName = tpM.UniqueName
                                Select Case Me.GetTableAxisIndex(tpM)
                                    Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Rows
                                        sAxis = "Row"
                                    Case Global.GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Axis.Cols
                                        sAxis = "Col"

                                End Select
                                Dim m As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Member = mvarCurrentCube.MemberFromUniqueName(tpM.UniqueName)
                                If m IsNot Nothing Then
                                    Try
                                        oLastClickedLevel = m.Level.NextLevel
                                    Catch ex As Exception
                                        Exit Sub
                                    End Try
                                Else
                                    Exit Sub
                                End If

                            Case False
                        End Select

                End Select

            End If

        End If


        ' CheckForDesigner sets IsItDesigner, which chooses between the designer path and direct
        ' execution.
        Call CheckForDesigner()

        If Me.IsItDesigner Then

            Try
                ' The flag is cleared before forwarding. Any exception from the designer call is
                ' reported through Utility.E instead of leaving the handler.
                Me.IsItDesigner = False

                Call DesignerCommandClick(sender,
                                          Nothing,
                                          "DDLevel",
                                          False,
                                          sUniqueName,
                                          oLastClickedLevel,
                                          "10" & (If(isHarray, "H", "")),
                                          sAxis, Nothing, Nothing)

            Catch ex As Exception
                GarroTix.Orion.Utility.E(ex)
            End Try

        Else

            ' Each drill replaces mvarQueryInternalBase with a new DrillDownLevel QueryHistory
            ' under the parent of mvarQueryHistories; its names are filled in below.
            If mvarQueryInternalBase IsNot Nothing Then
                mvarQueryInternalBase = Nothing
            End If
            mvarQueryInternalBase = New GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.QueryHistory(mvarQueryHistories.Parent, GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.InternalDrillTypeEnum.DrillDownLevel)

            ' This branch uses this item's Tag even if the member details above came from the
            ' owner item. A Tag of any other type ends the handler before anything runs.
            Select Case menuX.Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)
                Case True
                    Dim tpM As GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember
                    tpM = CType(menuX.Tag, GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableParserMember)


                    ' The new MDX engine is tried first, and an empty result falls back to
                    ' QueryDrillDown. Both engines work from the same qtrQuery.
                    NewMDX = PrepareDrillDownLevelMDX_NewMDXengine(tpM, qtrQuery)

                    ' New 
                    If NewMDX = "" Then
                        NewMDX = qtrQuery.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tpM), False, False)
                    End If


                    mvarQueryInternalBase.ShortName = tpM.LevelCaption
                    mvarQueryInternalBase.ItemUniqueName = tpM.LevelUniqueName
                    ' The history name is "DD " plus the localized MENU_LEVEL text and the level
                    ' caption in parentheses; for example, with MENU_LEVEL "Level" and caption
                    ' "Year" it reads DD Level(Year).
                    mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & tpM.LevelCaption & ")"

                Case False
                    Select Case menuX.Tag.GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Member)
                        Case True
                            Dim tpM As Microsoft.AnalysisServices.AdomdClient.Member
                            tpM = CType(menuX.Tag, Microsoft.AnalysisServices.AdomdClient.Member)

                            ' A member that GetTableAxisIndex cannot place (-1) ends the handler
                            ' before any MDX is built.
                            If Me.GetTableAxisIndex(tpM) = -1 Then
                                Exit Sub
                            End If

                            NewMDX = PrepareDrillDownLevelMDX_NewMDXengine(tpM, IsPlus, isHarray, qtrQuery)

                            Dim ind As Integer = 0

                            ' New 
                            If NewMDX = "" Then
                                ' The fallback needs a TableMember built from the member, its
                                ' parent level in the current cube, and its axis index.
                                NewMDX = qtrQuery.QueryDrillDown.GetDrillDownLevelMDX(New GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.TableMember(tpM, mvarCurrentCube.GetParentLevel(tpM), Me.GetTableAxisIndex(tpM)), False, False)
                            End If

                            mvarQueryInternalBase.ShortName = mvarCurrentCube.GetParentLevelCaption(tpM)
                            mvarQueryInternalBase.ItemUniqueName = tpM.LevelName
                            mvarQueryInternalBase.FriendlyName = "DD " & My.Resources.CubePlayerLocalization.MENU_LEVEL & "(" & mvarQueryInternalBase.ShortName & ")"

                        Case False
                            Exit Sub
                    End Select
            End Select

            ' recalc of total rows
            If TestingMod_SumAndAverage Then

                ' With table operations present, the plain drill MDX is first saved as the new
                ' base, both in the style and in TableOperationsBaseMDX, and only then extended by
                ' AdditionalRowsAndColumnsCalculation. The next drill rebuilds from this saved
                ' base rather than from the extended query.
                If qtrQuery.TableOperationsList.Count > 0 Then
                    IQueryTableStyle.SetValue("TableOperationsBaseMDX", NewMDX)
                    TableOperationsBaseMDX = NewMDX

                    NewMDX = AdditionalRowsAndColumnsCalculation(sender, e, qtrQuery, NewMDX)

                End If

            End If

            ' MOD_RECALCULATION
            Call LetsExecute(NewMDX)

        End If

    End Sub

End Class
End Namespace
