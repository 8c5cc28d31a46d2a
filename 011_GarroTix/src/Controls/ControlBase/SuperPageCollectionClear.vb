' Parameterless callback signature; handlers receive no index or page value.
Namespace Controls.ControlBase
    Public Delegate Sub SuperPageCollectionClear()
End Namespace
