' Parameterless callback signature; handlers receive no index or header value.
Namespace Controls.ControlBase
    Public Delegate Sub SuperHeaderCollectionClear()
End Namespace
