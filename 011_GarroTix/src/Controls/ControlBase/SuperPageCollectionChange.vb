' Callback signature passing an integer index together with a SuperTabPage value.
Namespace Controls.ControlBase
    Public Delegate Sub SuperPageCollectionChange(ByVal MyIndex As Integer, ByVal MyValue As SuperTabPage)
End Namespace
