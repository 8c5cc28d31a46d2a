''' <summary>
''' The table of the segments found: ABCAnalysisTable, the grid with one subtotal per segment and
''' a grand total, under the name the result window holds it by.
''' </summary>
Public Class ABCAnalysisTableFoundSource
    Inherits ABCAnalysisTable
End Class
