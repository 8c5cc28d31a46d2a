' Callback signature reporting which ToolButton changed, which property, and the value before the
' change.
Namespace Controls.SuperToolbar
    Public Delegate Sub ToolPropertyChangeHandler(ByVal MyButton As ToolButton, _
                                             ByVal MyProperty As ToolButtonPropertyEnum, _
                                             ByVal MyOldValue As Object)
End Namespace
