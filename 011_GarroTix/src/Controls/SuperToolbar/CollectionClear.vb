' Parameterless callback signature; handlers receive no index or ToolButton.
Namespace Controls.SuperToolbar
    Public Delegate Sub CollectionClear()
End Namespace
