' Read-write contract for type, style, caption, pushed, enabled and visible flags, an image index
' and an untyped Tag.
Namespace Controls.SuperToolbar
    Public Interface IToolButtonStyles
        Property ButtonType() As ToolButtonTypeEnum
        Property ButtonStyle() As ToolButtonStyleEnum
        Property Caption() As String
        Property Pushed() As Boolean
        Property Enabled() As Boolean
        Property Visible() As Boolean
        Property ImageIndex() As Integer
        Property Tag() As Object
    End Interface
End Namespace
