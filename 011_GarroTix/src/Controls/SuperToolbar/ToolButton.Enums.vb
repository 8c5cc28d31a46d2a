' Three enums: ToolButtonPropertyEnum names the property reported through
' ToolPropertyChangeHandler; the other two give a button's style and type.
Namespace Controls.SuperToolbar
    ''' <summary>
    ''' Values count up from zero in declaration order, so reordering shifts them.
    ''' </summary>
    Public Enum ToolButtonPropertyEnum
        Type
        Style
        Caption
        Pushed
        Enabled
        Visible
        ImageIndex
        Tag
        Size
        Title
        TextBounds
        AllowAllUserUp
        Value
    End Enum

    Public Enum ToolButtonStyleEnum
        Standard
        Text
        Icon
        IconText
        CheckedIconText
    End Enum

    Public Enum ToolButtonTypeEnum
        Button
        ButtonDropDown
        ComboBox
        Label
        Seperator
        Control
        Form
    End Enum
End Namespace
