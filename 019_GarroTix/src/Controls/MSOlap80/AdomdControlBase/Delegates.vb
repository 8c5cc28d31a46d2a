' Declares the callback type that reports a newly selected item by its index.
Option Explicit On

Namespace Controls.MSOlap80.AdomdControlBase

    Public Delegate Sub SelectionChangedHandler(ByVal index As Integer)
End Namespace
