''' <summary>
''' The short and long tooltip texts of a solution object or collection.
''' </summary>
Public Interface IToolTip
    ReadOnly Property ShortTooltip() As String
    ReadOnly Property LongTooltip() As String
End Interface
