' Callback signature that hands handlers a single Decimal value named lag.
Namespace Controls.SmartPanel
    Public Delegate Sub LagChangedHandler(ByVal lag As Decimal)
End Namespace
