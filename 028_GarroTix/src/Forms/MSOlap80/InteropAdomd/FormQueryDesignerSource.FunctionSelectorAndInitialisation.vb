' Connects the query designer's row and column function selectors to the function dialog, and
' builds the dimension browser with its docked source controls when the form starts. The selector
' handler opens a modal FormOlapFunctionSelector to add or edit a ParserFunction and writes the
' result back to the selector that raised the event. Delete, First and every confirmed Add or Edit
' then pass a HasChanged notice to OnQueryDesignerDataSource. InitialiseControls runs after the
' base form's setup, sets the localisation culture, builds the tab pages and the dimension, data,
' editor and selector controls, and reports any missing members. Only after that does it push the
' initial column state and set mvarRecordChanges.
#Region "Imports"

Option Explicit On

Imports System.Globalization
Imports System.ComponentModel
Imports GarroTix.Common.Tooltips
Imports GarroTix.MiniGraph
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Parser
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Controls.MSOlap80.AdomdControlBase
Imports GarroTix.Controls.MSOlap80.InteropAdomd
Imports GarroTix.Controls.MSOlap80.InteropAdomd.DimensionAllSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd.ResultsView.Results
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesignerDataSource
Imports GarroTix.Controls.MSOlap80.InteropAdomd.CubeBrowser
Imports GarroTix.Controls.MSOlap80.InteropAdomd.QueryDesigner.PredefineCalculation

#End Region

Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource

#Region "Constants"

#End Region

#Region "Variables"

    'superTabControl


    'superTabControl

#End Region

#Region "Control definitions"

#End Region

#Region "Query designer function selector"

    ''' <summary>
    ''' Raised by both function selector fields through their PropertyChanged events. The Handles
    ''' clause means both fields are WithEvents, so a new selector assigned in InitialiseControls is
    ''' hooked up here at once. MySender is the selector that raised the event, so added or edited
    ''' functions go back to it. MyData is passed ByRef but is only read, and only in the Edit case.
    ''' Any property value not listed below does nothing.
    ''' </summary>
    Private Sub OnQueryDesignerFunctionSelector(ByVal MySender As QueryDesignerFunctionSelector, _
                                                ByVal MyProperty As QueryDesignerFunctionSelector.PropertyEnum, _
                                                ByRef MyData As Object) _
                                                Handles mvarQueryRowFunctionSelector.PropertyChanged, _
                                                        mvarQueryColumnFunctionSelector.PropertyChanged

        ' variables
        Dim myDialog As FormOlapFunctionSelector
        ' Holds the function being edited, taken from MyData in the Edit case; the Add case does
        ' not use it.
        Dim myFunction As ParserFunction
        ' Set True only when the user confirms the dialog. Cancelling or closing the dialog leaves
        ' it False, so no change notice is sent.
        Dim myEditFunction As Boolean


        ' ======================================================= main body

        Select Case MyProperty
            ' The Add dialog starts empty, with blank strings, False flags and Nothing for the
            ' other arguments, bound to the designer's current cube.
            Case QueryDesignerFunctionSelector.PropertyEnum.Add
                ' set default values
                myEditFunction = False

                ' start dialog
                myDialog = New FormOlapFunctionSelector(QueryDesigner.Cube, "", "", "", _
                                  False, "", Nothing, False, Nothing)

                ' set image lists
                myDialog.ImageList16 = Me.ImageList16
                ' Both image lists come from this form, so the dialog shows the same icons as the
                ' form.
                myDialog.ImageList16Olap = Me.ImageList16Olap
                myDialog.SetButtonIcons()

                ' set name
                myDialog.txtName.Text = GetFunctionName(MySender, myDialog.txtName.Text)

                ' show dialog
                myDialog.ShowDialog(Me)

                ' process response
                ' ok
                If myDialog.DialogOk = True Then
                    ' update objects
                    MySender.AddSetFunction(myDialog.ParserFunction)
                    ' Set only after AddSetFunction returns, so an exception there skips both the
                    ' flag and the change notice.
                    myEditFunction = True
                End If

                ' unload dialog
                myDialog.Close()
                ' A form shown with ShowDialog is not disposed when it closes, so Dispose is
                ' called explicitly after Close. The reference is then cleared so the Edit case
                ' can reuse the variable.
                myDialog.Dispose()
                myDialog = Nothing

                ' if changed
                If myEditFunction = True Then
                    ' The change notice always names RowDataSource as its source, even when the
                    ' column selector raised the event.
                    OnQueryDesignerDataSource(RowDataSource, _
                                              QueryDesignerDataSource.PropertyEnum.HasChanged, _
                                              Nothing)
                End If

            ' Delete needs no dialog or data check, so it always raises the change notice.
            Case QueryDesignerFunctionSelector.PropertyEnum.Delete
                ' if changed
                OnQueryDesignerDataSource(RowDataSource, _
                                          QueryDesignerDataSource.PropertyEnum.HasChanged, _
                                          Nothing)

            ' First is handled like Delete: it raises the change notice with no other work.
            Case QueryDesignerFunctionSelector.PropertyEnum.First
                ' if changed
                OnQueryDesignerDataSource(RowDataSource, _
                                          QueryDesignerDataSource.PropertyEnum.HasChanged, _
                                          Nothing)

            ' Edit leaves without any message when MyData is Nothing. It also leaves when MyData's
            ' runtime type is not exactly ParserFunction, because GetType compares Type objects
            ' exactly and a derived type fails the test.
            Case QueryDesignerFunctionSelector.PropertyEnum.Edit
                ' set default values
                myEditFunction = False

                ' check data
                If MyData Is Nothing Then Exit Sub

                ' check data
                If MyData.GetType IsNot GetType(ParserFunction) Then Exit Sub

                ' convert data    
                myFunction = DirectCast(MyData, GarroTix.Connectors.MSOlap80.AdomdInterop.Parser.ParserFunction)

                ' start dialog
                myDialog = New FormOlapFunctionSelector(QueryDesigner.Cube, myFunction, Nothing)

                ' set image lists
                myDialog.ImageList16 = Me.ImageList16
                ' The image lists are set up the same way as in the Add case, so both dialogs look
                ' alike.
                myDialog.ImageList16Olap = Me.ImageList16Olap
                myDialog.SetButtonIcons()

                ' show dialog
                myDialog.ShowDialog(Me)

                ' process response
                ' ok
                If myDialog.DialogOk = True Then
                    ' update objects
                    MySender.EditSetFunction(myDialog.ParserFunction)
                    ' EditSetFunction is given the dialog's ParserFunction, which the dialog built
                    ' from myFunction. The flag is set only on OK.
                    myEditFunction = True
                End If

                ' unload dialog
                myDialog.Close()
                ' Released as in the Add case, because a modal dialog is not disposed by Close.
                myDialog.Dispose()
                myDialog = Nothing

                ' if changed
                If myEditFunction = True Then
                    ' Reaches the same HasChanged path as Add, again with RowDataSource as the
                    ' source.
                    OnQueryDesignerDataSource(RowDataSource, _
                                              QueryDesignerDataSource.PropertyEnum.HasChanged, _
                                              Nothing)
                End If

        End Select
    End Sub

#End Region

#Region "Initialisation"

    ''' <summary>Задатакомбинације query собе означене на основу каталога</summary>
    Protected Overrides Sub InitialiseControls()
        ' variables
        Dim missingMembers As String

        ' add base reference
        MyBase.InitialiseControls()

        ' initialise control
        mvarTabDimensionBrowser = New SuperTabStandard()
        ' The dimension browser is a tab control that fills its parent. Only its look and colours
        ' are set here. Its pages and their contents are added further down.
        mvarTabDimensionBrowser.BoldSelected = True
        mvarTabDimensionBrowser.TabLook = SuperTabStandard.TabLookEnum.Windows2003
        mvarTabDimensionBrowser.TextAlignment = StringAlignment.Near
        mvarTabDimensionBrowser.TextColor = Color.Black
        mvarTabDimensionBrowser.TextInactiveColor = Color.Black
        mvarTabDimensionBrowser.HeaderStartColor = Color.AliceBlue
        mvarTabDimensionBrowser.HeaderEndColor = Color.LightSteelBlue
        mvarTabDimensionBrowser.HeaderForeColor = Color.Black
        mvarTabDimensionBrowser.DrawBorder = True
        mvarTabDimensionBrowser.DrawBorderColor = Color.FromArgb(152, 186, 230)
        mvarTabDimensionBrowser.Dock = DockStyle.Fill


        ' initialise tab pages
        mvarPageMemberProperties = New SuperTabPage()
        ' Six pages are made, one for each kind of cube object. Each one later holds a single
        ' docked source control.
        mvarPageNamedSets = New SuperTabPage()
        mvarPageMeasures = New SuperTabPage()
        mvarPageKPIs = New SuperTabPage()
        mvarPageTimeDimensions = New SuperTabPage()
        mvarPageStandardDimensions = New SuperTabPage()

        ' set tab title
        mvarPageMemberProperties.Title = "Member properties"
        ' These English titles and tooltips are placeholders. Most are overwritten by localized
        ' resource strings below.
        mvarPageNamedSets.Title = "Named sets"
        mvarPageMeasures.Title = "Measures"
        mvarPageKPIs.Title = "KPIs"
        mvarPageTimeDimensions.Title = "Time dimensions"
        mvarPageStandardDimensions.Title = "Standard dimensions"

        ' set tab tooltip
        mvarPageMemberProperties.ToolTip = "Member properties"
        mvarPageNamedSets.ToolTip = "Named sets"
        mvarPageMeasures.ToolTip = "Measures"
        mvarPageKPIs.ToolTip = "KPIs"
        mvarPageTimeDimensions.ToolTip = "Time dimensions"
        mvarPageStandardDimensions.ToolTip = "Standard dimensions"

        ' если език није подешен или језик интернета
        If mvarCulture Is Nothing Then
            ' Runs only when no culture has been set. The CurrentCulture value is replaced
            ' straight away by the CreateSpecificCulture result on the next line.
            mvarCulture = CultureInfo.CurrentCulture
            mvarCulture = System.Globalization.CultureInfo.CreateSpecificCulture("")
        End If

        ' подеси локализацију
        My.Resources.CubePlayerLocalization.Culture = mvarCulture

        ' set tab title
        mvarPageMemberProperties.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES
        ' Five pages get resource titles and tooltips. The KPI page gets none, so it keeps the
        ' English "KPIs" text set above.
        mvarPageNamedSets.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_NAMED_SET
        mvarPageMeasures.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
        mvarPageTimeDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
        mvarPageStandardDimensions.Title = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION

        ' set tooltips
        mvarPageMemberProperties.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_MEMBER_PROPERTIES
        mvarPageNamedSets.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_NAMED_SET
        mvarPageMeasures.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_MEASURE_DIMENSION
        mvarPageTimeDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_TIME_DIMENSION
        mvarPageStandardDimensions.ToolTip = My.Resources.CubePlayerLocalization.TAB_PAGE_STANDARD_DIMENSION

        ' The extra tooltip text comes from the cube itself, so it is skipped when no cube is
        ' loaded. In that case the pages keep only the resource text.
        If Not mvarQueryDesigner.Cube Is Nothing Then
            ' Uses += so the cube's text is appended after the localized tooltip rather than
            ' replacing it.
            mvarPageTimeDimensions.ToolTip += mvarQueryDesigner.Cube.GetTimeDimensionsToolTip()
            mvarPageStandardDimensions.ToolTip += mvarQueryDesigner.Cube.GetStandardDimensionsToolTip()

            ' For any server type other than OLAP_90, the named-sets page uses the Z0000 resource
            ' string for both its title and its tooltip.
            If mvarQueryDesigner.Cube.ServerType <> OlapServerType.OLAP_90 Then
                ' for the 2000 and more versions
                mvarPageNamedSets.Title = My.Resources.CubePlayerLocalization.Z0000_TAB_PAGE_NAMED_SET_2005
                mvarPageNamedSets.ToolTip = My.Resources.CubePlayerLocalization.Z0000_TAB_PAGE_NAMED_SET_2005
            End If
        End If

        ' add tabs
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageMemberProperties)
        ' Pages are added in the order member properties, named sets, KPIs, measures, time,
        ' standard. The index used for selection below depends on this order.
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageNamedSets)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageKPIs)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageMeasures)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageTimeDimensions)
        mvarTabDimensionBrowser.SuperTabPages.Add(mvarPageStandardDimensions)

        ' activate tab
        If mvarTabDimensionBrowser.SuperTabPages.Count > 0 Then
            ' With all six pages added, Count is 6, so index 5 is selected, which is the Standard
            ' dimensions page. The Count check only guards against an empty collection.
            mvarTabDimensionBrowser.SelectedPageIndex = mvarTabDimensionBrowser.SuperTabPages.Count - 1
        End If

        ' stadnard dimension surce
        mvarStandardDimensionSource = New QueryDesignerDimensionSource(mvarQueryDesigner, _
                                                                       DimensionSource.DisplayModeEnum.StandardDimension, _
                                                                       DimensionSource.DisplayDepthEnum.Level, _
                                                                       True, True, True, False, True, True)
        ' The standard dimension source runs a different sequence from the others. It sets
        ' SelectedLanguage first, builds its popup menu before step one of the two-step state
        ' setup, and assigns CPParentForm between step one and step two. Keep this order when
        ' changing it.
        mvarStandardDimensionSource.SelectedLanguage = SelectedLanguage
        mvarStandardDimensionSource.ImageList16 = Me.ImageList16
        mvarStandardDimensionSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarStandardDimensionSource.PreparePopupMenu()
        mvarStandardDimensionSource.InitialiseControlState_Korak1()
        mvarStandardDimensionSource.ResetLocalization()
        ' put reference to global parent form
        mvarStandardDimensionSource.CPParentForm = Me
        ' initialise control
        mvarStandardDimensionSource.InitialiseControlState_Korak2()
        ' Only the standard, time and measure dimension sources report cube view changes to
        ' m_OnCubeViewChanged. The KPI and named-set sources are not wired here.
        mvarStandardDimensionSource.CubeViewChanged = AddressOf Me.m_OnCubeViewChanged

        ' time dimension source
        mvarTimeDimensionSource = New QueryDesignerDimensionSource(mvarQueryDesigner, _
                                                                       DimensionSource.DisplayModeEnum.TimeDimension, _
                                                                       DimensionSource.DisplayDepthEnum.Level, _
                                                                       True, True, True, False, True, True)
        ' The time, measure, KPI and named-set sources all run InitialiseControlState, then
        ' PreparePopupMenu, then SelectedLanguage, then ResetLocalization. They set the language
        ' after state and menu are built, unlike the standard source.
        mvarTimeDimensionSource.ImageList16 = Me.ImageList16
        mvarTimeDimensionSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarTimeDimensionSource.InitialiseControlState()
        mvarTimeDimensionSource.PreparePopupMenu()
        mvarTimeDimensionSource.SelectedLanguage = SelectedLanguage
        mvarTimeDimensionSource.ResetLocalization()
        ' put reference to global parent form
        mvarTimeDimensionSource.CPParentForm = Me
        mvarTimeDimensionSource.CubeViewChanged = AddressOf Me.m_OnCubeViewChanged

        ' measure dimension source
        mvarMeasureDimensionSource = New QueryDesignerDimensionSource(mvarQueryDesigner, _
                                                                       DimensionSource.DisplayModeEnum.MeasureDimension, _
                                                                       DimensionSource.DisplayDepthEnum.Level, _
                                                                       True, True, True, False, False, False)
        ' The measure, KPI and named-set sources pass False for the last three constructor flags.
        ' The standard and time sources pass True for them.
        mvarMeasureDimensionSource.ImageList16 = Me.ImageList16
        mvarMeasureDimensionSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarMeasureDimensionSource.InitialiseControlState()
        mvarMeasureDimensionSource.PreparePopupMenu()
        mvarMeasureDimensionSource.SelectedLanguage = SelectedLanguage
        mvarMeasureDimensionSource.ResetLocalization()
        ' put reference to global parent form
        mvarMeasureDimensionSource.CPParentForm = Me
        mvarMeasureDimensionSource.CubeViewChanged = AddressOf Me.m_OnCubeViewChanged

        ' kpi dimension source
        mvarKPIDimensionSource = New QueryDesignerDimensionSource(mvarQueryDesigner, _
                                                                       DimensionSource.DisplayModeEnum.KpiDimension, _
                                                                       DimensionSource.DisplayDepthEnum.Level, _
                                                                       True, True, True, False, False, False)
        mvarKPIDimensionSource.ImageList16 = Me.ImageList16
        mvarKPIDimensionSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarKPIDimensionSource.InitialiseControlState()
        mvarKPIDimensionSource.PreparePopupMenu()
        mvarKPIDimensionSource.SelectedLanguage = SelectedLanguage
        mvarKPIDimensionSource.ResetLocalization()
        ' put reference to global parent form
        mvarKPIDimensionSource.CPParentForm = Me

        ' name dimension source
        mvarNamedSetDimensionSource = New QueryDesignerDimensionSource(mvarQueryDesigner, _
                                                                       DimensionSource.DisplayModeEnum.NamedSetDimension, _
                                                                       DimensionSource.DisplayDepthEnum.Level, _
                                                                       True, True, True, False, False, False)
        ' The named-set source lands on the page whose title may have been swapped for the Z0000
        ' string above.
        mvarNamedSetDimensionSource.ImageList16 = Me.ImageList16
        mvarNamedSetDimensionSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarNamedSetDimensionSource.InitialiseControlState()
        mvarNamedSetDimensionSource.PreparePopupMenu()
        mvarNamedSetDimensionSource.SelectedLanguage = SelectedLanguage
        mvarNamedSetDimensionSource.ResetLocalization()
        ' put reference to global parent form
        mvarNamedSetDimensionSource.CPParentForm = Me


        'MemberPropertyDimension source
        mvarMemberPropertyDimensionSource = New QueryDesignerMemberPropertySource(Me, mvarQueryDesigner)
        ' The member property source also takes this form in its constructor. It gets only the
        ' 16-pixel image list, and no SelectedLanguage or ResetLocalization call is made for it
        ' here.
        mvarMemberPropertyDimensionSource.ImageList16 = Me.ImageList16
        ' initialise control
        mvarMemberPropertyDimensionSource.InitialiseControlState()
        mvarMemberPropertyDimensionSource.PreparePopupMenu()
        ' put reference to global parent form
        mvarMemberPropertyDimensionSource.CPParentForm = Me

        ' database properties
        mvarRowDataSource = New QueryDesignerDataSource(mvarQueryDesigner, DataTypeEnum.RowData)
        ' The row, column, measure and filter data sources are the same control type, told apart
        ' only by their DataTypeEnum. Each one runs PrepareParserObjects after its popup menu and
        ' before ResetLocalization.
        mvarRowDataSource.ImageList16 = Me.ImageList16
        mvarRowDataSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarRowDataSource.InitialiseControlState()
        mvarRowDataSource.PreparePopupMenu()
        mvarRowDataSource.PrepareParserObjects()
        mvarRowDataSource.ResetLocalization()
        ' put reference to global parent form
        mvarRowDataSource.CPParentForm = Me

        ' database properties
        mvarColumnDataSource = New QueryDesignerDataSource(mvarQueryDesigner, DataTypeEnum.ColumnData)
        ' The column data source is the one given the HasChanged notice at the end of this method.
        mvarColumnDataSource.ImageList16 = Me.ImageList16
        mvarColumnDataSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarColumnDataSource.InitialiseControlState()
        mvarColumnDataSource.PreparePopupMenu()
        mvarColumnDataSource.PrepareParserObjects()
        mvarColumnDataSource.ResetLocalization()
        ' put reference to global parent form
        mvarColumnDataSource.CPParentForm = Me

        ' database properties
        mvarMeasureDataSource = New QueryDesignerDataSource(mvarQueryDesigner, DataTypeEnum.MeasureData)
        mvarMeasureDataSource.ImageList16 = Me.ImageList16
        mvarMeasureDataSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarMeasureDataSource.InitialiseControlState()
        mvarMeasureDataSource.PreparePopupMenu()
        mvarMeasureDataSource.PrepareParserObjects()
        mvarMeasureDataSource.ResetLocalization()
        ' put reference to global parent form
        mvarMeasureDataSource.CPParentForm = Me

        ' database properties
        mvarFilterDataSource = New QueryDesignerDataSource(mvarQueryDesigner, DataTypeEnum.FilterData)
        mvarFilterDataSource.ImageList16 = Me.ImageList16
        mvarFilterDataSource.ImageList16Olap = Me.ImageList16Olap
        ' initialise control
        mvarFilterDataSource.InitialiseControlState()
        mvarFilterDataSource.PreparePopupMenu()
        mvarFilterDataSource.PrepareParserObjects()
        mvarFilterDataSource.ResetLocalization()
        ' put reference to global parent form
        mvarFilterDataSource.CPParentForm = Me

        ' database properties
        mvarMemberPropertyDataSource = New QueryDesignerMemberPropertyDataSource(mvarQueryDesigner)
        ' The member property data source takes no DataTypeEnum. Like its dimension counterpart,
        ' it gets only the 16-pixel image list.
        mvarMemberPropertyDataSource.ImageList16 = Me.ImageList16
        ' initialise control
        mvarMemberPropertyDataSource.InitialiseControlState()
        mvarMemberPropertyDataSource.PreparePopupMenu()
        mvarMemberPropertyDataSource.ResetLocalization()
        ' put reference to global parent form
        mvarMemberPropertyDataSource.CPParentForm = Me

        ' query editor
        mvarQueryEditorSource = New QueryDesignerEditorSource(mvarQueryDesigner)

        ' query designer function selector
        ' row data
        mvarQueryRowFunctionSelector = New QueryDesignerFunctionSelector(mvarQueryDesigner, DataTypeEnum.RowData)
        ' Assigning the WithEvents field hooks up OnQueryDesignerFunctionSelector for this
        ' instance. The same happens for the column selector below.
        mvarQueryRowFunctionSelector.ImageList16 = Me.ImageList16
        mvarQueryRowFunctionSelector.InitialiseControlState()
        mvarQueryRowFunctionSelector.ResetLocalization()
        ' put reference to global parent form
        mvarQueryRowFunctionSelector.CPParentForm = Me

        ' column data
        mvarQueryColumnFunctionSelector = New QueryDesignerFunctionSelector(mvarQueryDesigner, DataTypeEnum.ColumnData)
        ' The column selector is set up like the row selector, but with ColumnData. Both raise
        ' events into the same handler.
        mvarQueryColumnFunctionSelector.ImageList16 = Me.ImageList16
        mvarQueryColumnFunctionSelector.InitialiseControlState()
        mvarQueryColumnFunctionSelector.ResetLocalization()
        ' put reference to global parent form
        mvarQueryColumnFunctionSelector.CPParentForm = Me

        ' set positions
        mvarStandardDimensionSource.Dock = DockStyle.Fill
        ' Docking is set for every control here. Only the six dimension sources are placed on a
        ' tab page in this method; the data sources, editor and selectors are docked but not given
        ' a parent here.
        mvarTimeDimensionSource.Dock = DockStyle.Fill
        mvarMeasureDimensionSource.Dock = DockStyle.Fill
        mvarKPIDimensionSource.Dock = DockStyle.Fill
        mvarNamedSetDimensionSource.Dock = DockStyle.Fill
        mvarMemberPropertyDimensionSource.Dock = DockStyle.Fill

        ' set positions
        mvarRowDataSource.Dock = DockStyle.Fill
        mvarColumnDataSource.Dock = DockStyle.Fill
        mvarMeasureDataSource.Dock = DockStyle.Fill
        mvarFilterDataSource.Dock = DockStyle.Fill
        mvarMemberPropertyDataSource.Dock = DockStyle.Fill
        mvarQueryEditorSource.Dock = DockStyle.Fill
        mvarQueryRowFunctionSelector.Dock = DockStyle.Fill
        mvarQueryColumnFunctionSelector.Dock = DockStyle.Fill

        ' remove headers
        mvarStandardDimensionSource.ShowHeaders = False
        ' Headers are turned off for all twelve controls, since each one already sits under a tab
        ' title or other caption.
        mvarTimeDimensionSource.ShowHeaders = False
        mvarMeasureDimensionSource.ShowHeaders = False
        mvarKPIDimensionSource.ShowHeaders = False
        mvarNamedSetDimensionSource.ShowHeaders = False
        mvarMemberPropertyDimensionSource.ShowHeaders = False

        ' The data sources, query editor and both function selectors lose their headers in the
        ' same way as the dimension sources.
        mvarRowDataSource.ShowHeaders = False
        mvarColumnDataSource.ShowHeaders = False
        mvarMeasureDataSource.ShowHeaders = False
        mvarFilterDataSource.ShowHeaders = False
        mvarMemberPropertyDataSource.ShowHeaders = False
        mvarQueryEditorSource.ShowHeaders = False
        mvarQueryRowFunctionSelector.ShowHeaders = False
        mvarQueryColumnFunctionSelector.ShowHeaders = False

        'add controls to the page
        mvarPageStandardDimensions.Controls.Add(mvarStandardDimensionSource)
        ' Each dimension source goes onto the page that matches its display mode. The KPI source
        ' goes onto the page that kept its English title.
        mvarPageTimeDimensions.Controls.Add(mvarTimeDimensionSource)
        mvarPageMeasures.Controls.Add(mvarMeasureDimensionSource)
        mvarPageKPIs.Controls.Add(mvarKPIDimensionSource)
        mvarPageNamedSets.Controls.Add(mvarNamedSetDimensionSource)
        mvarPageMemberProperties.Controls.Add(mvarMemberPropertyDimensionSource)

        ' activate tab
        If mvarTabDimensionBrowser.SuperTabPages.Count > 0 Then
            ' Repeats the earlier selection after the pages got their controls, so the Standard
            ' dimensions page at index 5 is still the active one.
            mvarTabDimensionBrowser.SelectedPageIndex = mvarTabDimensionBrowser.SuperTabPages.Count - 1
        End If

        ' partial cube
        If Not Me.QueryDesigner Is Nothing Then
            ' check for any parsing problems
            If Me.QueryDesigner.MissingMembers.Count > 0 Then
                ' Joins the names with a comma and a line break. For example, entries A, B and C
                ' become A, then B, then C on separate lines, each line but the last ending in a
                ' comma. An empty first entry leaves the text empty, so the next entry is added
                ' without a separator.
                missingMembers = ""
                For index As Integer = 0 To Me.QueryDesigner.MissingMembers.Count - 1
                    If missingMembers = "" Then
                        missingMembers += Me.QueryDesigner.MissingMembers(index)
                    Else
                        missingMembers += "," & vbCrLf & Me.QueryDesigner.MissingMembers(index)
                    End If
                Next
                ' The list is cleared before the message is shown, so a later initialisation does
                ' not report the same members again.
                Me.QueryDesigner.MissingMembers.Clear()
                ' Count was above zero, but the text can still be empty if every entry is empty.
                ' In that case no message is shown.
                If missingMembers <> "" Then
                    ' The localized heading comes first, then a blank line, then the joined member
                    ' names. The result is shown as a warning box captioned CubePlayer.
                    missingMembers = My.Resources.CubePlayerLocalization.Z0009_MISSING_MEMBERS & vbCrLf & vbCrLf & missingMembers
                    MessageBox.Show(missingMembers, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                End If
            End If
        End If

        ' set visible column
        Me.OnQueryDesignerDataSource(Me.RowDataSource, QueryDesignerDataSource.PropertyEnum.ShowColumns, Nothing)
        ' ShowColumns is applied to the row source, and HasChanged is raised for the column
        ' source. Both go through the same handler that the function selectors use.
        Me.OnQueryDesignerDataSource(Me.ColumnDataSource, QueryDesignerDataSource.PropertyEnum.HasChanged, Nothing)

        ' Обележите слобода да се евидентирају промене
        mvarRecordChanges = True
    End Sub

#End Region

End Class
End Namespace
