' Callback signature passing an integer index together with a ToolButton.
Namespace Controls.SuperToolbar
    Public Delegate Sub CollectionChange(ByVal MyIndex As Integer, ByVal MyButton As ToolButton)
End Namespace
