' Callback signature passing an integer index together with a SuperHeader value.
Namespace Controls.ControlBase
    Public Delegate Sub SuperHeaderCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SuperHeader)
End Namespace
