Partial Public Class DialogCreateQueryParameter

    ''' <summary>
    ''' The item types the dialog's own code picks and tests in cmbItemType by name. The list
    ''' index is the QueryParameterItemTypeEnumeration value, as the COMBO_ITEM_TYPE constants
    ''' number it; MUCH_MORE is the free string expression, the one type that takes a data type.
    ''' </summary>
    Private Class Constants
        Public Enum ParamType As Integer
            MUCH_MORE = COMBO_ITEM_TYPE_STRING_EXPRESSION
            LEVEL_MEMBERS = COMBO_ITEM_TYPE_LEVEL_UNIQUE_NAME
            CHILDREN = COMBO_ITEM_TYPE_CHILD_MEMBER_UNIQUE_NAME
            MEASURES_HIERARCHY = COMBO_ITEM_TYPE_MEASURE_UNIQUE_NAME
            MEMBER_PROPERTY = COMBO_ITEM_TYPE_MEMBER_PROPERTY_UNIQUE_NAME
            MEMBER_PROPERTY_DESCRIPTIVE = COMBO_ITEM_TYPE_MEMBER_PROPERTY_VALUE
        End Enum
    End Class

End Class
