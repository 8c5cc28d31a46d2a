Option Strict On
Option Explicit On


Namespace My.Resources
    
    '''<summary>
    '''  A strongly-typed resource class, for looking up localized strings, etc.
    '''</summary>
    <Global.System.CodeDom.Compiler.GeneratedCodeAttribute("System.Resources.Tools.StronglyTypedResourceBuilder", "4.0.0.0"), _
     Global.System.Diagnostics.DebuggerNonUserCodeAttribute()> _
    Friend Class CubePlayerLocalization

        Private Shared resourceMan As Global.System.Resources.ResourceManager

        Private Shared resourceCulture As Global.System.Globalization.CultureInfo

        Friend Sub New()
            MyBase.New()
        End Sub

        '''<summary>
        '''  Returns the cached ResourceManager instance used by this class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If Object.ReferenceEquals(resourceMan, Nothing) Then
                    Dim temp As Global.System.Resources.ResourceManager = New Global.System.Resources.ResourceManager("CubePlayerLocalization", GetType(CubePlayerLocalization).Assembly)
                    resourceMan = temp
                End If
                Return resourceMan
            End Get
        End Property

        '''<summary>
        '''  Overrides the current thread's CurrentUICulture property for all
        '''  resource lookups using this strongly typed resource class.
        '''</summary>
        <Global.System.ComponentModel.EditorBrowsableAttribute(Global.System.ComponentModel.EditorBrowsableState.Advanced)> _
        Friend Shared Property Culture() As Global.System.Globalization.CultureInfo
            Get
                Return resourceCulture
            End Get
            Set(ByVal value As Global.System.Globalization.CultureInfo)
                resourceCulture = value
            End Set
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Applies to.
        '''</summary>
        Friend Shared ReadOnly Property COLUMN_HEADER_APPLIES_TO() As String
            Get
                Return ResourceManager.GetString("COLUMN_HEADER_APPLIES_TO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Filter Condition.
        '''</summary>
        Friend Shared ReadOnly Property COLUMN_HEADER_FILTER_CONDITION() As String
            Get
                Return ResourceManager.GetString("COLUMN_HEADER_FILTER_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend Shared ReadOnly Property COLUMN_HEADER_NAME() As String
            Get
                Return ResourceManager.GetString("COLUMN_HEADER_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to OLAP Function Selector.
        '''</summary>
        Friend Shared ReadOnly Property DIALOG_OLAP_FUNCTION_SELECTOR_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_OLAP_FUNCTION_SELECTOR_CAPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to OLAP Function Selector.
        '''</summary>
        Friend Shared ReadOnly Property DIALOG_OLAP_FUNCTION_SELECTOR_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_OLAP_FUNCTION_SELECTOR_TITLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select MP Filter.
        '''</summary>
        Friend Shared ReadOnly Property DIALOG_SELECT_MP_FILTER_CAPTION() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MP_FILTER_CAPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select MP Filter.
        '''</summary>
        Friend Shared ReadOnly Property DIALOG_SELECT_MP_FILTER_TITLE() As String
            Get
                Return ResourceManager.GetString("DIALOG_SELECT_MP_FILTER_TITLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Accept.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_ACCEPT() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ACCEPT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Filter.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_ADD_FILTER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ADD_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Apply this function.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_APPLY_THIS_FUNCTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_APPLY_THIS_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cancel.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_CANCEL() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CANCEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear All Filters.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_CLEAR_ALL_FILTERS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CLEAR_ALL_FILTERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Condition.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_CONDITION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Description.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_DESCRIPTION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_DESCRIPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Filter Conditions.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_FILTER_CONDITIONS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FILTER_CONDITIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Filter Expression.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_FILTER_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("ELEMENT_FILTER_EXPRESSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Help.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_HELP() As String
            Get
                Return ResourceManager.GetString("ELEMENT_HELP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Items.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_ITEMS() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ITEMS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member Property Name.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_MEMBER_PROPERTY_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_MEMBER_PROPERTY_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Name.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_NAME() As String
            Get
                Return ResourceManager.GetString("ELEMENT_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to On Measure.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_ON_MEASURE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_ON_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove Filter.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_REMOVE_FILTER() As String
            Get
                Return ResourceManager.GetString("ELEMENT_REMOVE_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to With Value.
        '''</summary>
        Friend Shared ReadOnly Property ELEMENT_WITH_VALUE() As String
            Get
                Return ResourceManager.GetString("ELEMENT_WITH_VALUE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Period.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_ADD_PERIOD() As String
            Get
                Return ResourceManager.GetString("LABEL_ADD_PERIOD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to After.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_AFTER() As String
            Get
                Return ResourceManager.GetString("LABEL_AFTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Aggregate Name:.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_AGGREGATE_NAME() As String
            Get
                Return ResourceManager.GetString("LABEL_AGGREGATE_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Before.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_BEFORE() As String
            Get
                Return ResourceManager.GetString("LABEL_BEFORE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear All Periods.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_CLEAR_ALL_PERIODS() As String
            Get
                Return ResourceManager.GetString("LABEL_CLEAR_ALL_PERIODS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Options.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_OPTIONS() As String
            Get
                Return ResourceManager.GetString("LABEL_OPTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Periods:.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_PERIODS() As String
            Get
                Return ResourceManager.GetString("LABEL_PERIODS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove period.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_REMOVE_PERIOD() As String
            Get
                Return ResourceManager.GetString("LABEL_REMOVE_PERIOD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Selected Member:.
        '''</summary>
        Friend Shared ReadOnly Property LABEL_SELECTED_MEMBER() As String
            Get
                Return ResourceManager.GetString("LABEL_SELECTED_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Export To Catalog....
        '''</summary>
        Friend Shared ReadOnly Property MENU_EXPORT_TO_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_EXPORT_TO_CATALOG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Import From Catalog....
        '''</summary>
        Friend Shared ReadOnly Property MENU_IMPORT_FROM_CATALOG() As String
            Get
                Return ResourceManager.GetString("MENU_IMPORT_FROM_CATALOG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Include As Measure.
        '''</summary>
        Friend Shared ReadOnly Property MENU_INCLUDE_AS_MEASURE() As String
            Get
                Return ResourceManager.GetString("MENU_INCLUDE_AS_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Will be deleted.
        '''</summary>
        Friend Shared ReadOnly Property MESSAGE_WILL_BE_DELETED() As String
            Get
                Return ResourceManager.GetString("MESSAGE_WILL_BE_DELETED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Filter Condition.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_FILTER_CONDITION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_FILTER_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Members.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_MEMBERS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Members to Columns.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_MEMBERS_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_MEMBERS_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Members to Filter.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_MEMBERS_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_MEMBERS_TO_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Members to Rows.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_MEMBERS_TO_ROWS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_MEMBERS_TO_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add Set Function.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_SET_FUNCTION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_SET_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add To Columns.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add To Data.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_DATA() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_DATA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add To Filter.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add To Member Properties.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add To Rows.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ADD_TO_ROWS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ADD_TO_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_AGGREGATE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_AGGREGATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to All named set.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ALL_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ALL_NAMED_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Columns.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_COLUMNS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Data.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_DATA() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_DATA", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Filter.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Member Property.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_MEMBER_PROPERTY() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_MEMBER_PROPERTY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Rows.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CLEAR_ROWS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CLEAR_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Copy.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_COPY() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_COPY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Measure.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_MEASURE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Measure Group.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_MEASURE_GROUP() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_MEASURE_GROUP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Member.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_MEMBER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Named Set.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_NAMED_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Named Set Group.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_NAMED_SET_GROUP() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_NAMED_SET_GROUP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create New Set.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CREATE_SET() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CREATE_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cut.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_CUT() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_CUT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Delete.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_DELETE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_DELETE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension Functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_DIMENSION_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_DIMENSION_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_EDIT() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_EDIT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit Filter Condition.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_EDIT_FILTER_CONDITION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_EDIT_FILTER_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit Set Function.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_EDIT_SET_FUNCTION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_EDIT_SET_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Extended Properties.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_EXTENDED_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_EXTENDED_PROPERTIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inner Functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_INNER_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_INNER_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ratio.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_1() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Growth.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_2() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Subtraction.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_3() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Addition.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_4() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Period.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_5() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_5", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Currency.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_6() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_6", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Absolute Difference.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_7() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_7", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Product Of Measures.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEASURE_TEMPLATE_8() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEASURE_TEMPLATE_8", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member Functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MEMBER_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MEMBER_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Dimensions to Columns.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_DIMENSION_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_DIMENSION_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Dimensions To Filter.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_DIMENSION_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_DIMENSION_TO_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Dimensions to Rows.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_DIMENSION_TO_ROWS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_DIMENSION_TO_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Down.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_DOWN() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_DOWN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move To Columns.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_TO_COLUMNS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_TO_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move To Filter.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_TO_FILTER() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_TO_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move To Rows.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_TO_ROWS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_TO_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move Up.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_MOVE_UP() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_MOVE_UP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to New Set.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_NEW_SET() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_NEW_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Organize.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ORGANIZE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ORGANIZE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Organize Dimensions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_ORGANIZE_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_ORGANIZE_DIMENSIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Paste.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_PASTE() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_PASTE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Properties.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_PROPERTIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Refresh.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_REFRESH() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_REFRESH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove Filter Condition.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_REMOVE_FILTER_CONDITION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_REMOVE_FILTER_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_REMOVE_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_REMOVE_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Search Members.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_SEARCH_MEMBERS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_SEARCH_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select All.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_SELECT_ALL() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_SELECT_ALL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Swap Axes.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_SWAP_AXES() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_SWAP_AXES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Functions.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_TIME_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_TIME_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Use Generate Function in Set.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_USE_GENERATE_FUNCTION() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_USE_GENERATE_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to View KPIs.
        '''</summary>
        Friend Shared ReadOnly Property POPUP_MENU_VIEW_KPIS() As String
            Get
                Return ResourceManager.GetString("POPUP_MENU_VIEW_KPIS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measures &amp; Dimension.
        '''</summary>
        Friend Shared ReadOnly Property TAB_PAGE_MEASURE_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_MEASURE_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member Properties.
        '''</summary>
        Friend Shared ReadOnly Property TAB_PAGE_MEMBER_PROPERTIES() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_MEMBER_PROPERTIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named Set.
        '''</summary>
        Friend Shared ReadOnly Property TAB_PAGE_NAMED_SET() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_NAMED_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Standard Dimensions.
        '''</summary>
        Friend Shared ReadOnly Property TAB_PAGE_STANDARD_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_STANDARD_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Time Dimensions.
        '''</summary>
        Friend Shared ReadOnly Property TAB_PAGE_TIME_DIMENSION() As String
            Get
                Return ResourceManager.GetString("TAB_PAGE_TIME_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0000_ELEMENT_COLUMN() As String
            Get
                Return ResourceManager.GetString("Z0000_ELEMENT_COLUMN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Row.
        '''</summary>
        Friend Shared ReadOnly Property Z0000_ELEMENT_ROW() As String
            Get
                Return ResourceManager.GetString("Z0000_ELEMENT_ROW", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0000_TAB_PAGE_NAMED_SET_2005() As String
            Get
                Return ResourceManager.GetString("Z0000_TAB_PAGE_NAMED_SET_2005", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select.
        '''</summary>
        Friend Shared ReadOnly Property Z0001_ELEMENT_SELECT() As String
            Get
                Return ResourceManager.GetString("Z0001_ELEMENT_SELECT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to After.
        '''</summary>
        Friend Shared ReadOnly Property Z00015_AFTER() As String
            Get
                Return ResourceManager.GetString("Z00015_AFTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Before.
        '''</summary>
        Friend Shared ReadOnly Property Z00015_BEFORE() As String
            Get
                Return ResourceManager.GetString("Z00015_BEFORE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Day(s).
        '''</summary>
        Friend Shared ReadOnly Property Z00015_DAY() As String
            Get
                Return ResourceManager.GetString("Z00015_DAY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Define distance between the present Member and your selected Member.
        '''</summary>
        Friend Shared ReadOnly Property Z00015_DEFINE_TIME_DISTANCE() As String
            Get
                Return ResourceManager.GetString("Z00015_DEFINE_TIME_DISTANCE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &apos;Define Time Format&apos;.
        '''</summary>
        Friend Shared ReadOnly Property Z00015_DEFINE_TIME_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z00015_DEFINE_TIME_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to For My Member.
        '''</summary>
        Friend Shared ReadOnly Property Z00015_FOR_MY_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z00015_FOR_MY_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Month(s).
        '''</summary>
        Friend Shared ReadOnly Property Z00015_MONTH() As String
            Get
                Return ResourceManager.GetString("Z00015_MONTH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Quarter(s).
        '''</summary>
        Friend Shared ReadOnly Property Z00015_QUARTER() As String
            Get
                Return ResourceManager.GetString("Z00015_QUARTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Week(s).
        '''</summary>
        Friend Shared ReadOnly Property Z00015_WEEK() As String
            Get
                Return ResourceManager.GetString("Z00015_WEEK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Year(s).
        '''</summary>
        Friend Shared ReadOnly Property Z00015_YEAR() As String
            Get
                Return ResourceManager.GetString("Z00015_YEAR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Bottom Count defines the number of elements to be retrieved from the bottom of the query axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_BOTTOMCOUNT() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_BOTTOMCOUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Bottom Percent returns the subset of elements whose cumulative total is at least a specified percentage of the total of the numeric expression..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_BOTTOMPERCENT() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_BOTTOMPERCENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Bottom Sum  returns the set whose cumulative total is at least a specified value..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_BOTTOMSUM() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_BOTTOMSUM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Filters the Query Axis, and returns only the tuples that meet the condition you specify..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Head returns the first parameter you define , starting from the beginning of the Query Axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_HEAD() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_HEAD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Orders a specified set, either ascending or descending, optionally preserving the hierarchies of the members..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_ORDER() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_ORDER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tail returns the last parameter you define, starting from the end of the Query Axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_TAIL() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_TAIL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Count  define the number of elements to be retrieved from the top of the query axix..
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_TOPCOUNT() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_TOPCOUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Percent returns a subset of elements from the beginning of a set whose cumulative total is at least a percent of the total of the numeric expression. .
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_TOPPERCENT() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_TOPPERCENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Top Sum returns a set with the top n values that meet or exceed a specified threshold.
        '''</summary>
        Friend Shared ReadOnly Property Z0002_FUNCTION_TOPSUM() As String
            Get
                Return ResourceManager.GetString("Z0002_FUNCTION_TOPSUM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Add.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_ADD() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_ADD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to and members.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_AND_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_AND_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ascending.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_ASC() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_ASC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Descending.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_DESC() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_DESC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension(s).
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_DIMENSIONS() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_DIMENSIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Down.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_DOWN() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_DOWN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchical.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_HIERARCHICAL() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_HIERARCHICAL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Inner Query.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_INNER_QUERY() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_INNER_QUERY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member(s).
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More &gt;&gt;.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_MORE() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_MORE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Organize(s).
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_ORGANIZE() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_ORGANIZE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_REMOVE() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_REMOVE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_SET() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Up.
        '''</summary>
        Friend Shared ReadOnly Property Z0003_ELEMENT_UP() As String
            Get
                Return ResourceManager.GetString("Z0003_ELEMENT_UP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select one or more Member  to create a Tuple.
        '''</summary>
        Friend Shared ReadOnly Property Z0004_SELECT_ONE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0004_SELECT_ONE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select two Members to create a : 
        '''Range or 
        '''Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0004_SELECT_ONE_MEMBER1() As String
            Get
                Return ResourceManager.GetString("Z0004_SELECT_ONE_MEMBER1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select one Member  to create a : 
        '''Range or 
        '''Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0004_SELECT_ONE_MEMBER2() As String
            Get
                Return ResourceManager.GetString("Z0004_SELECT_ONE_MEMBER2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Can not be empty.
        '''</summary>
        Friend Shared ReadOnly Property Z0005_CAN_NOT_BE_EMPTY() As String
            Get
                Return ResourceManager.GetString("Z0005_CAN_NOT_BE_EMPTY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The Members or attributes selected in this axis are also in use by the other axis. Therefore you cannot remove all measures..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_AXIS_FUNCTIONS_REMOVE_COLS() As String
            Get
                Return ResourceManager.GetString("Z0006_AXIS_FUNCTIONS_REMOVE_COLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please remove the Members or attributes from the other axis before removing the measures..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_AXIS_FUNCTIONS_REMOVE_COLS1() As String
            Get
                Return ResourceManager.GetString("Z0006_AXIS_FUNCTIONS_REMOVE_COLS1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The Members or attributes selected in this axis are also in use by the other axis. Therefore you cannot remove all measures..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_AXIS_FUNCTIONS_REMOVE_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0006_AXIS_FUNCTIONS_REMOVE_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please remove the Members or attributes from the other axis before removing the measures..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_AXIS_FUNCTIONS_REMOVE_ROWS1() As String
            Get
                Return ResourceManager.GetString("Z0006_AXIS_FUNCTIONS_REMOVE_ROWS1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to remove column (s) before removing members from hierarchy..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_GENERATE_REMOVE_COLS() As String
            Get
                Return ResourceManager.GetString("Z0006_GENERATE_REMOVE_COLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Only one hierarchy can be included in a Generate function argument, remove either the measures or additional hierarchy first..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_GENERATE_REMOVE_COLS1() As String
            Get
                Return ResourceManager.GetString("Z0006_GENERATE_REMOVE_COLS1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to remove row (s) before removing members from hierarchy..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_GENERATE_REMOVE_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0006_GENERATE_REMOVE_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Only one hierarchy can be included in a Generate function argument, remove either the measures or additional hierarchy first..
        '''</summary>
        Friend Shared ReadOnly Property Z0006_GENERATE_REMOVE_ROWS1() As String
            Get
                Return ResourceManager.GetString("Z0006_GENERATE_REMOVE_ROWS1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non hierarchical this function defines the order as it must be categories are listed in..
        '''</summary>
        Friend Shared ReadOnly Property Z0007_FUNCTION_Hierarchize() As String
            Get
                Return ResourceManager.GetString("Z0007_FUNCTION_Hierarchize", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ABC order this function orders the hierarchy members after sorting them with an order method..
        '''</summary>
        Friend Shared ReadOnly Property Z0007_FUNCTION_ORDER_BY_ABC() As String
            Get
                Return ResourceManager.GetString("Z0007_FUNCTION_ORDER_BY_ABC", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Remove this function removes the selected element.
        '''</summary>
        Friend Shared ReadOnly Property Z0007_FUNCTION_REMOVE() As String
            Get
                Return ResourceManager.GetString("Z0007_FUNCTION_REMOVE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Condition.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_CONDITION() As String
            Get
                Return ResourceManager.GetString("Z0008_CONDITION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Expression.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_EXPRESSION() As String
            Get
                Return ResourceManager.GetString("Z0008_EXPRESSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Filter condition not set.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_FILTER_CONDITION_NOT_SET() As String
            Get
                Return ResourceManager.GetString("Z0008_FILTER_CONDITION_NOT_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_NO() As String
            Get
                Return ResourceManager.GetString("Z0008_NO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No Filter Defined.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_NO_FILTER_DEFINED() As String
            Get
                Return ResourceManager.GetString("Z0008_NO_FILTER_DEFINED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Operator.
        '''</summary>
        Friend Shared ReadOnly Property Z0008_OPERATOR() As String
            Get
                Return ResourceManager.GetString("Z0008_OPERATOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Missing Members.
        '''</summary>
        Friend Shared ReadOnly Property Z0009_MISSING_MEMBERS() As String
            Get
                Return ResourceManager.GetString("Z0009_MISSING_MEMBERS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parent  children.
        '''</summary>
        Friend Shared ReadOnly Property Z0010_PARENT_CHILDREN() As String
            Get
                Return ResourceManager.GetString("Z0010_PARENT_CHILDREN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parent + children.
        '''</summary>
        Friend Shared ReadOnly Property Z0010_PARENT_CHILDREN_1() As String
            Get
                Return ResourceManager.GetString("Z0010_PARENT_CHILDREN_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Contribution.
        '''</summary>
        Friend Shared ReadOnly Property Z0011_FUNCTION_CONTRIBUTION() As String
            Get
                Return ResourceManager.GetString("Z0011_FUNCTION_CONTRIBUTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate.
        '''</summary>
        Friend Shared ReadOnly Property Z0011_FUNCTION_GENERATE() As String
            Get
                Return ResourceManager.GetString("Z0011_FUNCTION_GENERATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Subtotals.
        '''</summary>
        Friend Shared ReadOnly Property Z0011_FUNCTION_SUBTOTALS() As String
            Get
                Return ResourceManager.GetString("Z0011_FUNCTION_SUBTOTALS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 
        '''This option is not supported for OLAP cubes due to a connection issue.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_CANNOT_SWAP_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0012_CANNOT_SWAP_AXIS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 
        '''This option is not supported for OLAP cubes due to a connection issue. 
        '''Please use business layer to access this cube.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_CANNOT_SWAP_AXIS_1() As String
            Get
                Return ResourceManager.GetString("Z0012_CANNOT_SWAP_AXIS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Contribution function has already been applied on this column..
        '''</summary>
        Friend Shared ReadOnly Property Z0012_CONTRIBUTION_ALREADY_APPLYED1() As String
            Get
                Return ResourceManager.GetString("Z0012_CONTRIBUTION_ALREADY_APPLYED1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You cannot apply Generate or Contribution on columns which include measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_CONTRIBUTION_GENERATE() As String
            Get
                Return ResourceManager.GetString("Z0012_CONTRIBUTION_GENERATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to apply this function on column which include measure, please remove the measure from the following.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_CONTRIBUTION_GENERATE_1() As String
            Get
                Return ResourceManager.GetString("Z0012_CONTRIBUTION_GENERATE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate function has already been applied on this hierarchy..
        '''</summary>
        Friend Shared ReadOnly Property Z0012_FOR_EACH_ALREADY_APPLYED() As String
            Get
                Return ResourceManager.GetString("Z0012_FOR_EACH_ALREADY_APPLYED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate function has already been applied on this column..
        '''</summary>
        Friend Shared ReadOnly Property Z0012_FOR_EACH_ALREADY_APPLYED_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0012_FOR_EACH_ALREADY_APPLYED_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate function has already been applied on this row..
        '''</summary>
        Friend Shared ReadOnly Property Z0012_FOR_EACH_ALREADY_APPLYED_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0012_FOR_EACH_ALREADY_APPLYED_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate function with more than one hierarchy is not supported in this version. Please remove additional hierarchy first..
        '''</summary>
        Friend Shared ReadOnly Property Z0012_FOR_EACH_CANNOT_APPLY_TWICE() As String
            Get
                Return ResourceManager.GetString("Z0012_FOR_EACH_CANNOT_APPLY_TWICE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You cannot apply Generate  or to generate  or Contribution if: 
        '''-The location is slicer 
        '''Or 
        '''- One of the member is measure  ,or multiple hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_GENERATE_CONTRIBUTION() As String
            Get
                Return ResourceManager.GetString("Z0012_GENERATE_CONTRIBUTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to apply cub play function. Please verify that: 
        '''
        ''' - Location on slicer
        '''or 
        '''
        '''- At least one the member is measure  , or multiple hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0012_GENERATE_CONTRIBUTION_1() As String
            Get
                Return ResourceManager.GetString("Z0012_GENERATE_CONTRIBUTION_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Formating can be incorrect, double click to set.
        '''</summary>
        Friend Shared ReadOnly Property Z0014_NECJ_Contribution() As String
            Get
                Return ResourceManager.GetString("Z0014_NECJ_Contribution", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Formating can be incorrect, double click to set.
        '''</summary>
        Friend Shared ReadOnly Property Z0014_NECJ_Contribution_1() As String
            Get
                Return ResourceManager.GetString("Z0014_NECJ_Contribution_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Last period;double click to set.
        '''</summary>
        Friend Shared ReadOnly Property Z0014_NECJ_Contribution_2() As String
            Get
                Return ResourceManager.GetString("Z0014_NECJ_Contribution_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel period;double click to set.
        '''</summary>
        Friend Shared ReadOnly Property Z0014_NECJ_Contribution_3() As String
            Get
                Return ResourceManager.GetString("Z0014_NECJ_Contribution_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Calculate Manually.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_CALC_MANUALY() As String
            Get
                Return ResourceManager.GetString("Z0015_CALC_MANUALY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Date Calculate Advanced.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_DATE_CALCULATE() As String
            Get
                Return ResourceManager.GetString("Z0015_DATE_CALCULATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to An object, either with the same name, exists.
        '''Please change the name..
        '''</summary>
        Friend Shared ReadOnly Property Z0015_ERROR_OBJECT_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z0015_ERROR_OBJECT_EXISTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select ‘Today’ to view the final statement Click OK to Close Form.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_FORM_SELECT_TODAY() As String
            Get
                Return ResourceManager.GetString("Z0015_FORM_SELECT_TODAY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 12, [Period].[mmmm yyyy].[Day].[&lt;Today Date +(1)&gt;]).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_LAST_MONTH() As String
            Get
                Return ResourceManager.GetString("Z0015_LAST_MONTH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 1, [Period].[mmmm yyyy].DataMember.FirstChild).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_LAST_PERIOD() As String
            Get
                Return ResourceManager.GetString("Z0015_LAST_PERIOD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 4, [Period].[mmmm yyyy].[Day].[&lt;Today Date +(1)&gt;]).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_LAST_Quarter() As String
            Get
                Return ResourceManager.GetString("Z0015_LAST_Quarter", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 7, [Period].[mmmm yyyy].[Day].[&lt;Today Date +(1)&gt;]).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_LAST_WEEK() As String
            Get
                Return ResourceManager.GetString("Z0015_LAST_WEEK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 1, [Period].[mmmm yyyy].[Day].[&lt;Today Date +(1)&gt;]).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_LAST_YEAR() As String
            Get
                Return ResourceManager.GetString("Z0015_LAST_YEAR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to ParallelPeriod([Period].[mmmm yyyy].DataMember, 1, [Period].[mmmm yyyy].[Day].[&lt;Today Date +(1)&gt;]).
        '''</summary>
        Friend Shared ReadOnly Property Z0015_PARALEL_PERIOD() As String
            Get
                Return ResourceManager.GetString("Z0015_PARALEL_PERIOD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Period to Date, starting from the beginning until today.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_PERIOD_TO_DATE() As String
            Get
                Return ResourceManager.GetString("Z0015_PERIOD_TO_DATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Today Date.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_TODAY() As String
            Get
                Return ResourceManager.GetString("Z0015_TODAY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Yesterday Date.
        '''</summary>
        Friend Shared ReadOnly Property Z0015_YESTERDAY() As String
            Get
                Return ResourceManager.GetString("Z0015_YESTERDAY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You did not define how to calculate your closing period..
        '''</summary>
        Friend Shared ReadOnly Property Z0016_YOU_DID_NOT_1() As String
            Get
                Return ResourceManager.GetString("Z0016_YOU_DID_NOT_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Go to time dimension, Advanced Calculation, calculate manually.
        '''</summary>
        Friend Shared ReadOnly Property Z0016_YOU_DID_NOT_2() As String
            Get
                Return ResourceManager.GetString("Z0016_YOU_DID_NOT_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [Month].[Mmmm yyyy].DataMember.
        '''</summary>
        Friend Shared ReadOnly Property Z0017_THIS_MONTH() As String
            Get
                Return ResourceManager.GetString("Z0017_THIS_MONTH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [Quarter].[q yyyy].DataMember.
        '''</summary>
        Friend Shared ReadOnly Property Z0017_THIS_QUARTER() As String
            Get
                Return ResourceManager.GetString("Z0017_THIS_QUARTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [Week].[D-M-Y].DataMember.
        '''</summary>
        Friend Shared ReadOnly Property Z0017_THIS_WEEK() As String
            Get
                Return ResourceManager.GetString("Z0017_THIS_WEEK", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [Year].[Year].DataMember.
        '''</summary>
        Friend Shared ReadOnly Property Z0017_THIS_YEAR() As String
            Get
                Return ResourceManager.GetString("Z0017_THIS_YEAR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Suggested Format :.
        '''</summary>
        Friend Shared ReadOnly Property Z0018_SUGGESTED_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0018_SUGGESTED_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Use Suggested Format.
        '''</summary>
        Friend Shared ReadOnly Property Z0018_USE_SUGGESTED_FORMAT() As String
            Get
                Return ResourceManager.GetString("Z0018_USE_SUGGESTED_FORMAT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure  is already exists Please choose  another name.
        '''</summary>
        Friend Shared ReadOnly Property Z0019_MEASUE_WITH_NAME_1() As String
            Get
                Return ResourceManager.GetString("Z0019_MEASUE_WITH_NAME_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure  name.
        '''</summary>
        Friend Shared ReadOnly Property Z0019_MEASUE_WITH_NAME_2() As String
            Get
                Return ResourceManager.GetString("Z0019_MEASUE_WITH_NAME_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate This Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0019_MEASUE_WITH_NAME_3() As String
            Get
                Return ResourceManager.GetString("Z0019_MEASUE_WITH_NAME_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Generate.
        '''</summary>
        Friend Shared ReadOnly Property Z0019_MEASUE_WITH_NAME_4() As String
            Get
                Return ResourceManager.GetString("Z0019_MEASUE_WITH_NAME_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 
        '''Please insert measures to columns, in order this function to be executed.
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_1() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please remove all members under ROWS before inserting measures..
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_1A() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_1A", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Conflicts, one of measures that you are trying to insert already used as a member in one of the axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2A() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2A", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please remove all members before inserting measures into columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2A_1() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2A_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Conflicts, one of measures that you are trying to remove already used as a member in the other axis.
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2A_2() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2A_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Conflicts, one of measures that you are trying to insert already used as a member in one of the axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2B() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2B", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please remove all members from rows before inserting measures into columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2B_1() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2B_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Conflicts, one of measures that you are trying to remove already used as a member in the other axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0020_NO_EXECUTE_2B_2() As String
            Get
                Return ResourceManager.GetString("Z0020_NO_EXECUTE_2B_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Switch to measures in columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0021_MEASURES_IN_COLUMNS() As String
            Get
                Return ResourceManager.GetString("Z0021_MEASURES_IN_COLUMNS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Switch to measures in rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0021_MEASURES_IN_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0021_MEASURES_IN_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move valued element(s) from row to column. Please select at least one element and switch..
        '''</summary>
        Friend Shared ReadOnly Property Z0022_MOVE_LEFT() As String
            Get
                Return ResourceManager.GetString("Z0022_MOVE_LEFT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move element(s) left or right; select any number of elements in any order. Eliminates double rows or columns..
        '''</summary>
        Friend Shared ReadOnly Property Z0022_MOVE_LEFT_RIGHT() As String
            Get
                Return ResourceManager.GetString("Z0022_MOVE_LEFT_RIGHT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move selected element(s) to same row. Eliminates double rows..
        '''</summary>
        Friend Shared ReadOnly Property Z0022_MOVE_RIGHT() As String
            Get
                Return ResourceManager.GetString("Z0022_MOVE_RIGHT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move element(s) up or down, select any number of elements. Eliminates row in between.
        '''</summary>
        Friend Shared ReadOnly Property Z0022_MOVE_UP_DOWN() As String
            Get
                Return ResourceManager.GetString("Z0022_MOVE_UP_DOWN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple.
        '''</summary>
        Friend Shared ReadOnly Property Z0023_TUPLE_1() As String
            Get
                Return ResourceManager.GetString("Z0023_TUPLE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple.
        '''</summary>
        Friend Shared ReadOnly Property Z0023_TUPLE_2() As String
            Get
                Return ResourceManager.GetString("Z0023_TUPLE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create Tuple from selected members.
        '''</summary>
        Friend Shared ReadOnly Property Z0023_TUPLE_CREATE() As String
            Get
                Return ResourceManager.GetString("Z0023_TUPLE_CREATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create Set from selected members.
        '''</summary>
        Friend Shared ReadOnly Property Z0023_TUPLE_MEMBERS_ONLY() As String
            Get
                Return ResourceManager.GetString("Z0023_TUPLE_MEMBERS_ONLY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Date format is : &apos;mmm yyyy&apos; and &apos;yyyy&apos; as an alternative.
        '''</summary>
        Friend Shared ReadOnly Property Z0024_DATE_FORMAT_QUESTION_MARK_1() As String
            Get
                Return ResourceManager.GetString("Z0024_DATE_FORMAT_QUESTION_MARK_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Date format is : &apos;mmm yyyy&apos; and &apos;yyyy&apos; as an alternative.
        '''</summary>
        Friend Shared ReadOnly Property Z0024_DATE_FORMAT_QUESTION_MARK_2() As String
            Get
                Return ResourceManager.GetString("Z0024_DATE_FORMAT_QUESTION_MARK_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to and.
        '''</summary>
        Friend Shared ReadOnly Property Z0025_LABEL_PERIODS_AND() As String
            Get
                Return ResourceManager.GetString("Z0025_LABEL_PERIODS_AND", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Nonempty.
        '''</summary>
        Friend Shared ReadOnly Property Z0025_NONEMPTY() As String
            Get
                Return ResourceManager.GetString("Z0025_NONEMPTY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Selected Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0025_SELECTED_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0025_SELECTED_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drill Down Level.
        '''</summary>
        Friend Shared ReadOnly Property Z0026_DRILL_DOWN_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0026_DRILL_DOWN_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drill Down  Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0026_DRILL_DOWN_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0026_DRILL_DOWN_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drill Down Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0026_DRILL_DOWN_SET() As String
            Get
                Return ResourceManager.GetString("Z0026_DRILL_DOWN_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The current function is Set, It will drill down according to  Members in Filter condition..
        '''</summary>
        Friend Shared ReadOnly Property Z0027_CURRENT_FUNCTION_1() As String
            Get
                Return ResourceManager.GetString("Z0027_CURRENT_FUNCTION_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The current function is Member, It will drill down  according to last Member in Filter condition..
        '''</summary>
        Friend Shared ReadOnly Property Z0027_CURRENT_FUNCTION_2() As String
            Get
                Return ResourceManager.GetString("Z0027_CURRENT_FUNCTION_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The current function is level, It will drill down according to current level..
        '''</summary>
        Friend Shared ReadOnly Property Z0027_CURRENT_FUNCTION_3() As String
            Get
                Return ResourceManager.GetString("Z0027_CURRENT_FUNCTION_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The current function is audit, You can view the function in  FILTER panel and change if you want.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_CURRENT_FUNCTION_4() As String
            Get
                Return ResourceManager.GetString("Z0027_CURRENT_FUNCTION_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Level.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0027_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member or Level.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_MEMBER_OR_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0027_MEMBER_OR_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To the level.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_TO_THE_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0027_TO_THE_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to To the member.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_TO_THE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0027_TO_THE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have to select level !.
        '''</summary>
        Friend Shared ReadOnly Property Z0027_YOU_HAVE_TO_SELECT_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0027_YOU_HAVE_TO_SELECT_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Cube.
        '''</summary>
        Friend Shared ReadOnly Property Z0028_LOCAL_CUBE() As String
            Get
                Return ResourceManager.GetString("Z0028_LOCAL_CUBE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local cube persists for the current session only, to change. 
        '''Please go to Tools Options and click IS_PERSISTEn.
        '''</summary>
        Friend Shared ReadOnly Property Z0028_LOCAL_CUBE_1() As String
            Get
                Return ResourceManager.GetString("Z0028_LOCAL_CUBE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item is already exist.
        '''</summary>
        Friend Shared ReadOnly Property Z0029_ITEM_EXIST() As String
            Get
                Return ResourceManager.GetString("Z0029_ITEM_EXIST", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item already used on one of the axis and therefor you cannot add it to the FILTER.
        '''</summary>
        Friend Shared ReadOnly Property Z0029_ITEM_EXIST_1() As String
            Get
                Return ResourceManager.GetString("Z0029_ITEM_EXIST_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query must contain at least one Dimension before applying this function..
        '''</summary>
        Friend Shared ReadOnly Property Z0030_AT_LEAST_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z0030_AT_LEAST_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Query must contain at least one Measure before applying this function..
        '''</summary>
        Friend Shared ReadOnly Property Z0030_AT_LEAST_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0030_AT_LEAST_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Function has not yet been executed. Click on Measure Functions in order to execute and show this view setting..
        '''</summary>
        Friend Shared ReadOnly Property Z0030_NOT_CALCULATED() As String
            Get
                Return ResourceManager.GetString("Z0030_NOT_CALCULATED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Contribution cannot work with more than one measure !.
        '''</summary>
        Friend Shared ReadOnly Property Z0031_CONTRIBUTION_NOT_IMPLEMENTED() As String
            Get
                Return ResourceManager.GetString("Z0031_CONTRIBUTION_NOT_IMPLEMENTED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drill Up Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0032_DRILL_UP_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0032_DRILL_UP_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drill Up Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0032_DRILL_UP_SET() As String
            Get
                Return ResourceManager.GetString("Z0032_DRILL_UP_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Isolate.
        '''</summary>
        Friend Shared ReadOnly Property Z0032_ISOLATE() As String
            Get
                Return ResourceManager.GetString("Z0032_ISOLATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Please select one of the following options !.
        '''</summary>
        Friend Shared ReadOnly Property Z0032_PLEASE_SELECT() As String
            Get
                Return ResourceManager.GetString("Z0032_PLEASE_SELECT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Visual Totals.
        '''</summary>
        Friend Shared ReadOnly Property Z0032_VISUALTOTALS() As String
            Get
                Return ResourceManager.GetString("Z0032_VISUALTOTALS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_CREATE_LOCAL_CUBE() As String
            Get
                Return ResourceManager.GetString("Z0033_CREATE_LOCAL_CUBE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create Local Cube.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_1() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Cube is a new cube definition that created based on Indicator or Many  Measures in Columns Each measure can be compared to its brother.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_2() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Data parallel in rows comparing Relative Time Period, Relative Dimension Or Relative Members..
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_3() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &apos;Arrangment of periodic Columns as Rows allows you to Compare Method Of performance or a known Set Using a graph..
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_4() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &apos;Arrangement Of periodic Columns as Rows allows you to Manage a Comparison Method That is to be Performant , a known Set  or a simple &lt;&lt;Trend&gt;&gt;.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_4a() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_4a", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Period Dimension Is Not Bound To Any Measure..
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_5() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_5", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Cube process aborted..
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_ABORTED() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_ABORTED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Put Funbction Here.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_COLUMN() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_COLUMN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select Measure Here.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_LOCAL_CUBE_ROW() As String
            Get
                Return ResourceManager.GetString("Z0033_LOCAL_CUBE_ROW", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Periods.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_PARALLEL_PERIODS() As String
            Get
                Return ResourceManager.GetString("Z0033_PARALLEL_PERIODS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Period Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_PARALLEL_PERIODS_DIALOG() As String
            Get
                Return ResourceManager.GetString("Z0033_PARALLEL_PERIODS_DIALOG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Periode: Use First Child if you want to show  [Period].CurrentMember as First Child(Year-&gt;qaurter-&gt;Month-&gt;Week-&gt;Day). Use Last Child if you want to show  [Period].CurrentMember as Last Child. .
        '''</summary>
        Friend Shared ReadOnly Property Z0033_PARALLEL_PERIODS_FIRST() As String
            Get
                Return ResourceManager.GetString("Z0033_PARALLEL_PERIODS_FIRST", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Periode: Use First Child if you want to show  [Period].CurrentMember as First Child. Use Last Child if you want to show  [Period].CurrentMember as Last Child.
        '''</summary>
        Friend Shared ReadOnly Property Z0033_PARALLEL_PERIODS_LAST() As String
            Get
                Return ResourceManager.GetString("Z0033_PARALLEL_PERIODS_LAST", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to restriction: Cube can not have more than one Period Dimension..
        '''</summary>
        Friend Shared ReadOnly Property Z0033_PARALLEL_PERIODS_RESTRICTION() As String
            Get
                Return ResourceManager.GetString("Z0033_PARALLEL_PERIODS_RESTRICTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Suggest format:.
        '''</summary>
        Friend Shared ReadOnly Property Z0034_Suggest_format() As String
            Get
                Return ResourceManager.GetString("Z0034_Suggest_format", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Test it.
        '''</summary>
        Friend Shared ReadOnly Property Z0034_Test_it() As String
            Get
                Return ResourceManager.GetString("Z0034_Test_it", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear Cache.
        '''</summary>
        Friend Shared ReadOnly Property Z0035_CLEAR_CACHE() As String
            Get
                Return ResourceManager.GetString("Z0035_CLEAR_CACHE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Clear the last member in the set.
        '''</summary>
        Friend Shared ReadOnly Property Z0035_CLEAR_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0035_CLEAR_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Begins_With.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_BEGINS_WITH() As String
            Get
                Return ResourceManager.GetString("Z0036_BEGINS_WITH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Case Sensitive.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_CASE_SENSITIV() As String
            Get
                Return ResourceManager.GetString("Z0036_CASE_SENSITIV", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Contains.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_CONTAINS() As String
            Get
                Return ResourceManager.GetString("Z0036_CONTAINS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Do you want save te node’s path as property?.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_DO_YOU_WANT() As String
            Get
                Return ResourceManager.GetString("Z0036_DO_YOU_WANT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to It seems that the object and destination belong to different objects.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_ERR_DIFF_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0036_ERR_DIFF_HIERARCHY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Do you want to add the object? the action might cause an error..
        '''</summary>
        Friend Shared ReadOnly Property Z0036_ERR_DIFF_HIERARCHY_1() As String
            Get
                Return ResourceManager.GetString("Z0036_ERR_DIFF_HIERARCHY_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Find.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_FIND() As String
            Get
                Return ResourceManager.GetString("Z0036_FIND", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to In order to be calculated, setting in the object must be present in the designer.
        '''</summary>
        Friend Shared ReadOnly Property Z0036_OBJECT_AND_DESIGNER() As String
            Get
                Return ResourceManager.GetString("Z0036_OBJECT_AND_DESIGNER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The object is already used in columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_ALREADY_IN_COLS() As String
            Get
                Return ResourceManager.GetString("Z0037_ALREADY_IN_COLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The object is already used in filter.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_ALREADY_IN_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0037_ALREADY_IN_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The object already used in measures.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_ALREADY_IN_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0037_ALREADY_IN_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The object is already used in rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_ALREADY_IN_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0037_ALREADY_IN_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot add non-measure property (dimension, attribute, set, etc.) to measure axis.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_CANNOT_ADD_NON_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0037_CANNOT_ADD_NON_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot create set from items.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_FAILED_TO_CREATE_SET() As String
            Get
                Return ResourceManager.GetString("Z0037_FAILED_TO_CREATE_SET", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Failed to find a default hierarchy for the selected items.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_FAILED_TO_DETECT_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0037_FAILED_TO_DETECT_HIERARCHY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Failed to find a default hierarchy for the selected items..
        '''</summary>
        Friend Shared ReadOnly Property Z0037_FAILED_TO_DETECT_HIERARCHY_1() As String
            Get
                Return ResourceManager.GetString("Z0037_FAILED_TO_DETECT_HIERARCHY_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Import aborted.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_IMPORT_ABORTED() As String
            Get
                Return ResourceManager.GetString("Z0037_IMPORT_ABORTED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named set exists on more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_NAMED_SET_HIERARCHY_COUNT() As String
            Get
                Return ResourceManager.GetString("Z0037_NAMED_SET_HIERARCHY_COUNT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named set exists on more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_NAMED_SET_HIERARCHY_COUNT_1() As String
            Get
                Return ResourceManager.GetString("Z0037_NAMED_SET_HIERARCHY_COUNT_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named set exists on more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_NAMED_SET_HIERARCHY_COUNT_2() As String
            Get
                Return ResourceManager.GetString("Z0037_NAMED_SET_HIERARCHY_COUNT_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot import named set. Named set exists on more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0037_NAMED_SET_HIERARCHY_COUNT_3() As String
            Get
                Return ResourceManager.GetString("Z0037_NAMED_SET_HIERARCHY_COUNT_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Can&apos;t create local member..
        '''</summary>
        Friend Shared ReadOnly Property Z0038_LOCAL_MEMBER_FAILED_TO_CREATE() As String
            Get
                Return ResourceManager.GetString("Z0038_LOCAL_MEMBER_FAILED_TO_CREATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to  Can not create a new member, due to no parent..
        '''</summary>
        Friend Shared ReadOnly Property Z0038_LOCAL_MEMBER_NO_PARENT() As String
            Get
                Return ResourceManager.GetString("Z0038_LOCAL_MEMBER_NO_PARENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot create local set.
        '''</summary>
        Friend Shared ReadOnly Property Z0038_LOCAL_SET_FAILED() As String
            Get
                Return ResourceManager.GetString("Z0038_LOCAL_SET_FAILED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot add measures group to this axis. Measures group can be add to measures axis only..
        '''</summary>
        Friend Shared ReadOnly Property Z0038_MEASURES_TO_MEASURES_ONLY() As String
            Get
                Return ResourceManager.GetString("Z0038_MEASURES_TO_MEASURES_ONLY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named set hierarchy can not be detected .
        '''</summary>
        Friend Shared ReadOnly Property Z0038_NAMED_SET_HIERARCHY_CAN_NOT_DETECT() As String
            Get
                Return ResourceManager.GetString("Z0038_NAMED_SET_HIERARCHY_CAN_NOT_DETECT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Named set does not belong to a regular hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0038_NAMED_SET_NOT_CREATE_GROUP() As String
            Get
                Return ResourceManager.GetString("Z0038_NAMED_SET_NOT_CREATE_GROUP", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 
        '''This option is not supported for OLAP cubes due to a connection issue. Please use business layer to buy this function.
        '''</summary>
        Friend Shared ReadOnly Property Z0039_NOT_IMPLEMNETED() As String
            Get
                Return ResourceManager.GetString("Z0039_NOT_IMPLEMNETED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Ends_with.
        '''</summary>
        Friend Shared ReadOnly Property Z0040_ENDS_WITH() As String
            Get
                Return ResourceManager.GetString("Z0040_ENDS_WITH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not create ,try swap member in same hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0041_TUPLE_H_EXISTS() As String
            Get
                Return ResourceManager.GetString("Z0041_TUPLE_H_EXISTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not create ,same hierarchy exists.
        '''</summary>
        Friend Shared ReadOnly Property Z0041_TUPLE_H_EXISTS_1() As String
            Get
                Return ResourceManager.GetString("Z0041_TUPLE_H_EXISTS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not create, same hierarchy exists.
        '''</summary>
        Friend Shared ReadOnly Property Z0041_TUPLE_H_EXISTS_2() As String
            Get
                Return ResourceManager.GetString("Z0041_TUPLE_H_EXISTS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not  create ,same hierarchy exists.
        '''</summary>
        Friend Shared ReadOnly Property Z0041_TUPLE_H_EXISTS_3() As String
            Get
                Return ResourceManager.GetString("Z0041_TUPLE_H_EXISTS_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Define Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0042_DEFINE_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0042_DEFINE_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Format String.
        '''</summary>
        Friend Shared ReadOnly Property Z0042_FORMAT_STRING() As String
            Get
                Return ResourceManager.GetString("Z0042_FORMAT_STRING", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Name.
        '''</summary>
        Friend Shared ReadOnly Property Z0042_MEASURE_NAME() As String
            Get
                Return ResourceManager.GetString("Z0042_MEASURE_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Tuple.
        '''</summary>
        Friend Shared ReadOnly Property Z0042_MEASURE_TUPLE() As String
            Get
                Return ResourceManager.GetString("Z0042_MEASURE_TUPLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Solve Order.
        '''</summary>
        Friend Shared ReadOnly Property Z0042_SOLVE_ORDER() As String
            Get
                Return ResourceManager.GetString("Z0042_SOLVE_ORDER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0043_HIERARCHIES() As String
            Get
                Return ResourceManager.GetString("Z0043_HIERARCHIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not be used because their are Tuples on axis.
        '''</summary>
        Friend Shared ReadOnly Property Z0044_TUPLES_ON_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0044_TUPLES_ON_AXIS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can not be used on slicer with more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0044_TUPLES_ON_AXIS_1() As String
            Get
                Return ResourceManager.GetString("Z0044_TUPLES_ON_AXIS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Tuple can be used for single member only, on columns or rows..
        '''</summary>
        Friend Shared ReadOnly Property Z0044_TUPLES_ON_AXIS_2() As String
            Get
                Return ResourceManager.GetString("Z0044_TUPLES_ON_AXIS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0045_CREATE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0045_CREATE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Create Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0045_CREATE_Set() As String
            Get
                Return ResourceManager.GetString("Z0045_CREATE_Set", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Load From Excel.
        '''</summary>
        Friend Shared ReadOnly Property Z0045_LOAD_FROM_EXCEL() As String
            Get
                Return ResourceManager.GetString("Z0045_LOAD_FROM_EXCEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Operator.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Operator.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_1() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Aggregate() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Aggregate", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Except.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Except() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Except", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to  - (Minus).
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Minus() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Minus", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to + (Plus).
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Plus() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Plus", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Set() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Set", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Union.
        '''</summary>
        Friend Shared ReadOnly Property Z0046_OPERATOR_Union() As String
            Get
                Return ResourceManager.GetString("Z0046_OPERATOR_Union", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Operations.
        '''</summary>
        Friend Shared ReadOnly Property Z0047_ELEMENT_OPERATIONS() As String
            Get
                Return ResourceManager.GetString("Z0047_ELEMENT_OPERATIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Operations.
        '''</summary>
        Friend Shared ReadOnly Property Z0047_ELEMENT_OPERATIONS_1() As String
            Get
                Return ResourceManager.GetString("Z0047_ELEMENT_OPERATIONS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Either Tuple or Parallel  exists in designer.
        '''</summary>
        Friend Shared ReadOnly Property Z0048_ERROR_TUPLE_ANDPARALLEL() As String
            Get
                Return ResourceManager.GetString("Z0048_ERROR_TUPLE_ANDPARALLEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Either Tuple or Parallel  exists in designer , make sure to clean them before creating new one.
        '''</summary>
        Friend Shared ReadOnly Property Z0048_ERROR_TUPLE_ANDPARALLEL_1() As String
            Get
                Return ResourceManager.GetString("Z0048_ERROR_TUPLE_ANDPARALLEL_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This hierarchy can cause errors especially if the model includes more than one Fact table.
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_CAUSE() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_CAUSE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can not add this hierarchy since another hierarchy exists on columns axis and causes the error..
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_NOT_ADD() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_NOT_ADD", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can not add this hierarchy since another hierarchy exists on columns axis and causes the error..
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_COLS() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_COLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can not add this hierarchy since another hierarchy exists on filter axis and causes the error..
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_FILTER() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_FILTER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can not add this hierarchy since another hierarchy exists on measure axis and causes the error..
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_MEAUSRE() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_MEAUSRE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You can not add this hierarchy since another hierarchy exists on rows axis and causes the error..
        '''</summary>
        Friend Shared ReadOnly Property Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0048_HIERARCHY_CAN_NOT_ADD_EXIST_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cube Views.
        '''</summary>
        Friend Shared ReadOnly Property Z0049_CUBE_VIEWS() As String
            Get
                Return ResourceManager.GetString("Z0049_CUBE_VIEWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Sort.
        '''</summary>
        Friend Shared ReadOnly Property Z0050_SORT() As String
            Get
                Return ResourceManager.GetString("Z0050_SORT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Sort By Design.
        '''</summary>
        Friend Shared ReadOnly Property Z0050_SORT_BY_DESIGN() As String
            Get
                Return ResourceManager.GetString("Z0050_SORT_BY_DESIGN", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Sort By Name.
        '''</summary>
        Friend Shared ReadOnly Property Z0050_SORT_BY_NAME() As String
            Get
                Return ResourceManager.GetString("Z0050_SORT_BY_NAME", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Range / Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0051_RANGE_OR_SET_1() As String
            Get
                Return ResourceManager.GetString("Z0051_RANGE_OR_SET_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Range / Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0051_RANGE_OR_SET_2() As String
            Get
                Return ResourceManager.GetString("Z0051_RANGE_OR_SET_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Range / Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0051_RANGE_OR_SET_3() As String
            Get
                Return ResourceManager.GetString("Z0051_RANGE_OR_SET_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Range / Set.
        '''</summary>
        Friend Shared ReadOnly Property Z0051_RANGE_OR_SET_4() As String
            Get
                Return ResourceManager.GetString("Z0051_RANGE_OR_SET_4", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Make sure that all the Members are from the same hierarchy..
        '''</summary>
        Friend Shared ReadOnly Property Z0052_HIERARCHY_RESTRICTION_0() As String
            Get
                Return ResourceManager.GetString("Z0052_HIERARCHY_RESTRICTION_0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to 
        '''This option is not supported for OLAP cubes due to a connection issue.
        '''</summary>
        Friend Shared ReadOnly Property Z0052_HIERARCHY_RESTRICTION_1() As String
            Get
                Return ResourceManager.GetString("Z0052_HIERARCHY_RESTRICTION_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to More than one Hierarchy Exists in the Designer.
        '''</summary>
        Friend Shared ReadOnly Property Z0053_ONE_HIERARCHY_ONLY() As String
            Get
                Return ResourceManager.GetString("Z0053_ONE_HIERARCHY_ONLY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to add more than one hierarchy to the OLAP query in this version of the designer.
        '''</summary>
        Friend Shared ReadOnly Property Z0053_ONE_HIERARCHY_ONLY_1() As String
            Get
                Return ResourceManager.GetString("Z0053_ONE_HIERARCHY_ONLY_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Aggregate.
        '''</summary>
        Friend Shared ReadOnly Property Z0054_AGGREGATE() As String
            Get
                Return ResourceManager.GetString("Z0054_AGGREGATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Lag.
        '''</summary>
        Friend Shared ReadOnly Property Z0054_LAG() As String
            Get
                Return ResourceManager.GetString("Z0054_LAG", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to MDX not applicable for Calculated Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0054_NOT_APLICABLE() As String
            Get
                Return ResourceManager.GetString("Z0054_NOT_APLICABLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Single.
        '''</summary>
        Friend Shared ReadOnly Property Z0054_SINGLE() As String
            Get
                Return ResourceManager.GetString("Z0054_SINGLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Allowed Elements.
        '''</summary>
        Friend Shared ReadOnly Property Z0055_ALLOWED_ELEMENTS() As String
            Get
                Return ResourceManager.GetString("Z0055_ALLOWED_ELEMENTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parameter.
        '''</summary>
        Friend Shared ReadOnly Property Z0055_PARAMETER() As String
            Get
                Return ResourceManager.GetString("Z0055_PARAMETER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select only one Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0055_SELECT_ONLY_ONE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0055_SELECT_ONLY_ONE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot reconstruct designer , unknown query expression.
        '''</summary>
        Friend Shared ReadOnly Property Z0056_CANNOT_RECONSTRUCT() As String
            Get
                Return ResourceManager.GetString("Z0056_CANNOT_RECONSTRUCT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Cannot reconstruct designer , unknown query expression.
        '''</summary>
        Friend Shared ReadOnly Property Z0056_CANNOT_RECONSTRUCT_1() As String
            Get
                Return ResourceManager.GetString("Z0056_CANNOT_RECONSTRUCT_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Move element ,  CTRL up/down.
        '''</summary>
        Friend Shared ReadOnly Property Z0057_MOVE_ELEMENTS() As String
            Get
                Return ResourceManager.GetString("Z0057_MOVE_ELEMENTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Change Start Date.
        '''</summary>
        Friend Shared ReadOnly Property Z0058_CHANGE_START_DATE() As String
            Get
                Return ResourceManager.GetString("Z0058_CHANGE_START_DATE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to recognize the member format please select the date manually..
        '''</summary>
        Friend Shared ReadOnly Property Z0058_CHANGE_START_DATE_1() As String
            Get
                Return ResourceManager.GetString("Z0058_CHANGE_START_DATE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to The member format was not recognized please use mm/yyyy format..
        '''</summary>
        Friend Shared ReadOnly Property Z0058_CHANGE_START_DATE_2() As String
            Get
                Return ResourceManager.GetString("Z0058_CHANGE_START_DATE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Caption.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_CAPTION() As String
            Get
                Return ResourceManager.GetString("Z0059_CAPTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_DIMENSION() As String
            Get
                Return ResourceManager.GetString("Z0059_DIMENSION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0059_HIERARCHY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to IQ.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_IQ() As String
            Get
                Return ResourceManager.GetString("Z0059_IQ", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to LCM.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_LCM() As String
            Get
                Return ResourceManager.GetString("Z0059_LCM", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to LCS.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_LCS() As String
            Get
                Return ResourceManager.GetString("Z0059_LCS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Level.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0059_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0059_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to NS.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_NS() As String
            Get
                Return ResourceManager.GetString("Z0059_NS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Path.
        '''</summary>
        Friend Shared ReadOnly Property Z0059_PATH() As String
            Get
                Return ResourceManager.GetString("Z0059_PATH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Accumulated.
        '''</summary>
        Friend Shared ReadOnly Property Z0060_ACCUMULATED() As String
            Get
                Return ResourceManager.GetString("Z0060_ACCUMULATED", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Average.
        '''</summary>
        Friend Shared ReadOnly Property Z0060_AVERAGE() As String
            Get
                Return ResourceManager.GetString("Z0060_AVERAGE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Simple calculations.
        '''</summary>
        Friend Shared ReadOnly Property Z0060_SIMPLE_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("Z0060_SIMPLE_CALCULATIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Upper Level.
        '''</summary>
        Friend Shared ReadOnly Property Z0060_UPPER_LEVEL() As String
            Get
                Return ResourceManager.GetString("Z0060_UPPER_LEVEL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Make a Simple Calculation.
        '''</summary>
        Friend Shared ReadOnly Property Z0061_SIMPLE_CALCULATION() As String
            Get
                Return ResourceManager.GetString("Z0061_SIMPLE_CALCULATION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to No.
        '''</summary>
        Friend Shared ReadOnly Property Z0061_SIMPLE_CALCULATION_NO() As String
            Get
                Return ResourceManager.GetString("Z0061_SIMPLE_CALCULATION_NO", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Yes.
        '''</summary>
        Friend Shared ReadOnly Property Z0061_SIMPLE_CALCULATION_YES() As String
            Get
                Return ResourceManager.GetString("Z0061_SIMPLE_CALCULATION_YES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Time Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0062_PARALLEL_TIME_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0062_PARALLEL_TIME_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Growth, Decline, Growth%, Decline%, Contributions.
        '''</summary>
        Friend Shared ReadOnly Property Z0063_RELATIVE_CALCULATIONS() As String
            Get
                Return ResourceManager.GetString("Z0063_RELATIVE_CALCULATIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Mathematic Calculations.
        '''</summary>
        Friend Shared ReadOnly Property Z0064_MATH_CALCULATIOS() As String
            Get
                Return ResourceManager.GetString("Z0064_MATH_CALCULATIOS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Referenced Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to <CODE LANG="MDX">.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_1() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to </CODE>.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_2() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;sc&gt;.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_2_1() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_2_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to &lt;/sc&gt;.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_2_2() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_2_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [Measures].
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_3() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to [.
        '''</summary>
        Friend Shared ReadOnly Property Z0065_REFERENCED_MEASURE_3_1() As String
            Get
                Return ResourceManager.GetString("Z0065_REFERENCED_MEASURE_3_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Format String : can define precision, thousand ,separator , currency and more...
        '''</summary>
        Friend Shared ReadOnly Property Z0066_FORMAT_STRING_IN_DESIGNER() As String
            Get
                Return ResourceManager.GetString("Z0066_FORMAT_STRING_IN_DESIGNER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Format String Expression : define a value and its representation, by defining the way of the representation for : positive , negative , null .
        '''</summary>
        Friend Shared ReadOnly Property Z0066_FORMAT_STRING_IN_DESIGNER_1() As String
            Get
                Return ResourceManager.GetString("Z0066_FORMAT_STRING_IN_DESIGNER_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Basic Features : You can change measure items name , drag to change order, during drag you can choose to add to specific axis and in the corresponding location on the axis..
        '''</summary>
        Friend Shared ReadOnly Property Z0066_FORMAT_STRING_IN_DESIGNER_2() As String
            Get
                Return ResourceManager.GetString("Z0066_FORMAT_STRING_IN_DESIGNER_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Use last characters to indicate hierarchy names on slicer.
        '''</summary>
        Friend Shared ReadOnly Property Z0066_FORMAT_STRING_IN_DESIGNER_3() As String
            Get
                Return ResourceManager.GetString("Z0066_FORMAT_STRING_IN_DESIGNER_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Reorder Tuple members hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0067_REORDER_TUPLE_HIERARCHIES() As String
            Get
                Return ResourceManager.GetString("Z0067_REORDER_TUPLE_HIERARCHIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Preserve.
        '''</summary>
        Friend Shared ReadOnly Property Z0068_PRESERVE() As String
            Get
                Return ResourceManager.GetString("Z0068_PRESERVE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to All.
        '''</summary>
        Friend Shared ReadOnly Property Z0068_PRESERVE_ALL() As String
            Get
                Return ResourceManager.GetString("Z0068_PRESERVE_ALL", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to None.
        '''</summary>
        Friend Shared ReadOnly Property Z0068_PRESERVE_NONE() As String
            Get
                Return ResourceManager.GetString("Z0068_PRESERVE_NONE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parent.
        '''</summary>
        Friend Shared ReadOnly Property Z0068_PRESERVE_PARENT() As String
            Get
                Return ResourceManager.GetString("Z0068_PRESERVE_PARENT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to This Feature is not yet supported in the designer..
        '''</summary>
        Friend Shared ReadOnly Property Z0069_NOT_SUPPORTES() As String
            Get
                Return ResourceManager.GetString("Z0069_NOT_SUPPORTES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Tuple - multiple Measures is not yet supported in this version..
        '''</summary>
        Friend Shared ReadOnly Property Z0070_MEASURE_TUPLE_MULTIPLE() As String
            Get
                Return ResourceManager.GetString("Z0070_MEASURE_TUPLE_MULTIPLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Tuple - multiple Measures is not yet supported..
        '''</summary>
        Friend Shared ReadOnly Property Z0070_MEASURE_TUPLE_MULTIPLE_1a() As String
            Get
                Return ResourceManager.GetString("Z0070_MEASURE_TUPLE_MULTIPLE_1a", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to A second measure will be allowed in a future version.
        '''</summary>
        Friend Shared ReadOnly Property Z0070_MEASURE_TUPLE_MULTIPLE_1b() As String
            Get
                Return ResourceManager.GetString("Z0070_MEASURE_TUPLE_MULTIPLE_1b", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Multiple measures to use Measure Tuple axis can not be used at this version..
        '''</summary>
        Friend Shared ReadOnly Property Z0070_MEASURE_TUPLE_MULTIPLE_2() As String
            Get
                Return ResourceManager.GetString("Z0070_MEASURE_TUPLE_MULTIPLE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Member selector dialog.
        '''</summary>
        Friend Shared ReadOnly Property Z0071_MEMBER_DIALOG_SELECTOR() As String
            Get
                Return ResourceManager.GetString("Z0071_MEMBER_DIALOG_SELECTOR", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Select Calculation Type.
        '''</summary>
        Friend Shared ReadOnly Property Z0071_MEMBER_DIALOG_SELECTOR_CALCULATION_TYPE() As String
            Get
                Return ResourceManager.GetString("Z0071_MEMBER_DIALOG_SELECTOR_CALCULATION_TYPE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Math Calculation.
        '''</summary>
        Friend Shared ReadOnly Property Z0071_MEMBER_DIALOG_SELECTOR_MATH() As String
            Get
                Return ResourceManager.GetString("Z0071_MEMBER_DIALOG_SELECTOR_MATH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to MDX Query Expression.
        '''</summary>
        Friend Shared ReadOnly Property Z0071_MEMBER_DIALOG_SELECTOR_MDX() As String
            Get
                Return ResourceManager.GetString("Z0071_MEMBER_DIALOG_SELECTOR_MDX", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Simple Calculation.
        '''</summary>
        Friend Shared ReadOnly Property Z0071_MEMBER_DIALOG_SELECTOR_SIMPLE() As String
            Get
                Return ResourceManager.GetString("Z0071_MEMBER_DIALOG_SELECTOR_SIMPLE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit.
        '''</summary>
        Friend Shared ReadOnly Property Z0072_EDIT() As String
            Get
                Return ResourceManager.GetString("Z0072_EDIT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit End Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0072_EDIT_END_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0072_EDIT_END_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit Range Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0072_EDIT_RANGE_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0072_EDIT_RANGE_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Edit Start Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0072_EDIT_START_MEMBER() As String
            Get
                Return ResourceManager.GetString("Z0072_EDIT_START_MEMBER", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Use As...
        '''</summary>
        Friend Shared ReadOnly Property Z0073_USE_AS_WITH() As String
            Get
                Return ResourceManager.GetString("Z0073_USE_AS_WITH", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Use as ...
        '''</summary>
        Friend Shared ReadOnly Property Z0073_USE_AS_WITH_NOT() As String
            Get
                Return ResourceManager.GetString("Z0073_USE_AS_WITH_NOT", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set / Range.
        '''</summary>
        Friend Shared ReadOnly Property Z0074_SET_OR_RANGE() As String
            Get
                Return ResourceManager.GetString("Z0074_SET_OR_RANGE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set / Range.
        '''</summary>
        Friend Shared ReadOnly Property Z0074_SET_OR_RANGE_1() As String
            Get
                Return ResourceManager.GetString("Z0074_SET_OR_RANGE_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set / Range.
        '''</summary>
        Friend Shared ReadOnly Property Z0074_SET_OR_RANGE_2() As String
            Get
                Return ResourceManager.GetString("Z0074_SET_OR_RANGE_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Set / Range.
        '''</summary>
        Friend Shared ReadOnly Property Z0074_SET_OR_RANGE_3() As String
            Get
                Return ResourceManager.GetString("Z0074_SET_OR_RANGE_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parent.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_Ascendants() As String
            Get
                Return ResourceManager.GetString("Z0075_Ascendants", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Siblings.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_Children() As String
            Get
                Return ResourceManager.GetString("Z0075_Children", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to First Child.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_FirstChild() As String
            Get
                Return ResourceManager.GetString("Z0075_FirstChild", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Item n.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_Item_n() As String
            Get
                Return ResourceManager.GetString("Z0075_Item_n", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Last Child.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_LastChild() As String
            Get
                Return ResourceManager.GetString("Z0075_LastChild", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Next Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_NextMember() As String
            Get
                Return ResourceManager.GetString("Z0075_NextMember", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Parallel Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_ParallelMember() As String
            Get
                Return ResourceManager.GetString("Z0075_ParallelMember", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Prev Member.
        '''</summary>
        Friend Shared ReadOnly Property Z0075_PrevMember() As String
            Get
                Return ResourceManager.GetString("Z0075_PrevMember", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Relative Measure.
        '''</summary>
        Friend Shared ReadOnly Property Z0076_RELATIVE_MEASURE() As String
            Get
                Return ResourceManager.GetString("Z0076_RELATIVE_MEASURE", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Functions.
        '''</summary>
        Friend Shared ReadOnly Property Z0077_HIERARCHY_FUNCTIONS() As String
            Get
                Return ResourceManager.GetString("Z0077_HIERARCHY_FUNCTIONS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0078_NON_EMPTY_COLS() As String
            Get
                Return ResourceManager.GetString("Z0078_NON_EMPTY_COLS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0078_NON_EMPTY_COLS_0() As String
            Get
                Return ResourceManager.GetString("Z0078_NON_EMPTY_COLS_0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0078_NON_EMPTY_COLS_1() As String
            Get
                Return ResourceManager.GetString("Z0078_NON_EMPTY_COLS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Columns.
        '''</summary>
        Friend Shared ReadOnly Property Z0078_NON_EMPTY_COLS_2() As String
            Get
                Return ResourceManager.GetString("Z0078_NON_EMPTY_COLS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0079_NON_EMPTY_ROWS() As String
            Get
                Return ResourceManager.GetString("Z0079_NON_EMPTY_ROWS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0079_NON_EMPTY_ROWS_0() As String
            Get
                Return ResourceManager.GetString("Z0079_NON_EMPTY_ROWS_0", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non Empty Rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0079_NON_EMPTY_ROWS_2() As String
            Get
                Return ResourceManager.GetString("Z0079_NON_EMPTY_ROWS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Non empty rows.
        '''</summary>
        Friend Shared ReadOnly Property Z0079_NON_EMPTY_ROWS1() As String
            Get
                Return ResourceManager.GetString("Z0079_NON_EMPTY_ROWS1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drop Hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0080_DROP_HIERARCHY() As String
            Get
                Return ResourceManager.GetString("Z0080_DROP_HIERARCHY", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Drop The selected hierarchy from the result set.
        '''</summary>
        Friend Shared ReadOnly Property Z0080_DROP_HIERARCHY_1() As String
            Get
                Return ResourceManager.GetString("Z0080_DROP_HIERARCHY_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measure Axis.
        '''</summary>
        Friend Shared ReadOnly Property Z0081_MEASURE_AXIS() As String
            Get
                Return ResourceManager.GetString("Z0081_MEASURE_AXIS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to You have to place measures in columns..
        '''</summary>
        Friend Shared ReadOnly Property Z0081_MEASURE_AXIS_1() As String
            Get
                Return ResourceManager.GetString("Z0081_MEASURE_AXIS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Measures should be placed on columns to execute the process. Another choice can be to create new measure and insert it on columns..
        '''</summary>
        Friend Shared ReadOnly Property Z0081_MEASURE_AXIS_2() As String
            Get
                Return ResourceManager.GetString("Z0081_MEASURE_AXIS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to define Local Calculated Elements.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_LOCAL_CALCULATED_ELEMENTS() As String
            Get
                Return ResourceManager.GetString("Z0082_LOCAL_CALCULATED_ELEMENTS", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Local Calculation is member of a hierarchy and will be calculated on the SOLVE order ground.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_LOCAL_CALCULATED_ELEMENTS_1() As String
            Get
                Return ResourceManager.GetString("Z0082_LOCAL_CALCULATED_ELEMENTS_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to perform due to many dimensions on slicer. Try to eliminate the dimensions.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_LOCAL_CALCULATED_ELEMENTS_2() As String
            Get
                Return ResourceManager.GetString("Z0082_LOCAL_CALCULATED_ELEMENTS_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Unable to perform due to many hierarchies on columns or rows. Try to expand the hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_LOCAL_CALCULATED_ELEMENTS_3() As String
            Get
                Return ResourceManager.GetString("Z0082_LOCAL_CALCULATED_ELEMENTS_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Reorder Hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_REORDER_HIERARCHIES() As String
            Get
                Return ResourceManager.GetString("Z0082_REORDER_HIERARCHIES", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to reorder Hierarchies.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_REORDER_HIERARCHIES_1() As String
            Get
                Return ResourceManager.GetString("Z0082_REORDER_HIERARCHIES_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Reorder Hierarchies allows you to change the arrangment of Axis Hierarchies you can reorder Hierarchy elements also, drop non valued dimension.
        '''</summary>
        Friend Shared ReadOnly Property Z0082_REORDER_HIERARCHIES_2() As String
            Get
                Return ResourceManager.GetString("Z0082_REORDER_HIERARCHIES_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0083_DIMENSION_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z0083_DIMENSION_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0083_DIMENSION_FUNCTION_1() As String
            Get
                Return ResourceManager.GetString("Z0083_DIMENSION_FUNCTION_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0083_DIMENSION_FUNCTION_2() As String
            Get
                Return ResourceManager.GetString("Z0083_DIMENSION_FUNCTION_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Dimension Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0083_DIMENSION_FUNCTION_3() As String
            Get
                Return ResourceManager.GetString("Z0083_DIMENSION_FUNCTION_3", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0084_HIERARCHY_FUNCTION() As String
            Get
                Return ResourceManager.GetString("Z0084_HIERARCHY_FUNCTION", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy Function.
        '''</summary>
        Friend Shared ReadOnly Property Z0084_HIERARCHY_FUNCTION_1() As String
            Get
                Return ResourceManager.GetString("Z0084_HIERARCHY_FUNCTION_1", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy Function is valid when the slicer contains more than one hierarchy.
        '''</summary>
        Friend Shared ReadOnly Property Z0084_HIERARCHY_FUNCTION_2() As String
            Get
                Return ResourceManager.GetString("Z0084_HIERARCHY_FUNCTION_2", resourceCulture)
            End Get
        End Property

        '''<summary>
        '''  Looks up a localized string similar to Hierarchy Function is valid only when the Slicer has a number of hierarchies. Expand the slicer hierarchy in column or rows to see the function..
        '''</summary>
        Friend Shared ReadOnly Property Z0084_HIERARCHY_FUNCTION_3() As String
            Get
                Return ResourceManager.GetString("Z0084_HIERARCHY_FUNCTION_3", resourceCulture)
            End Get
        End Property
    End Class
End Namespace
