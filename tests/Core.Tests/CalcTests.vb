' Checks the formula engine on its own and through the grid, where cells refer to each other by
' A1-style addresses.
Imports Xunit

' Formulas of the calculation engine and of the result grid's Excel mode.
Public Class CalcTests
    <Fact>
    Public Sub FormulaIsEvaluatedWithPrecedenceFunctionsAndText()
        Dim engine As New CalcEngine.CalcEngine()
        ' (2 + 3) * 4 is 20 and 2 ^ 3 is 8, which gives 12, so parentheses, * and ^ are applied
        ' before -.
        Assert.Equal(12.0, engine.Evaluate("=(2 + 3) * 4 - 2 ^ 3"))
        ' The result is 4, not -4, so unary minus binds tighter than ^.
        Assert.Equal(4.0, engine.Evaluate("-2 ^ 2"))
        Assert.Equal("big!", engine.Evaluate("IF(SUM(1, 2, 3) >= 6, ""big"" & ""!"", ""small"")"))
        engine.Variables("rate") = 0.5
        ' 0.5 × 99.9 is 49.95, which rounds to 50.
        Assert.Equal(50.0, engine.Evaluate("ROUND(rate * 99.9, 0)"))
        ' An unknown function and a wrong argument count both raise ArgumentException.
        Assert.Throws(Of ArgumentException)(Function() engine.Evaluate("NOSUCH(1)"))
        Assert.Throws(Of ArgumentException)(Function() engine.Evaluate("ABS(1, 2)"))
    End Sub

    <Fact>
    Public Sub GridCellFormulaReadsOtherCellsByAddress()
        Using grid As New GarroTix.WinForms.MultiSelectFlexGrid()
            grid.Rows.Count = 4 : grid.Cols.Count = 3
            grid.Rows.Fixed = 1 : grid.Cols.Fixed = 1
            ' Column 1 is A and row 1 is 1, so grid(3, 2) is B3. A2 holds the text "5", which SUM
            ' counts as a number: (10 + 5) × 2 = 30, and B3 = 30 + 1 = 31.
            grid.FirstDataRow = 1 : grid.FirstDataColumn = 1
            grid(1, 1) = 10.0 : grid(2, 1) = "5" : grid(1, 2) = 2.0
            grid(3, 1) = "=SUM(A1:A2) * B1"
            grid(3, 2) = "=A3 + 1"
            Assert.Equal("B3", grid.GetAddress(3, 2))
            Assert.Equal(30.0, grid.Evaluate(3, 1))
            Assert.Equal(31.0, grid.Evaluate(3, 2))
            grid(2, 2) = "=B2"
            ' A cell that refers to itself raises InvalidOperationException.
            Assert.Throws(Of InvalidOperationException)(Function() grid.Evaluate(2, 2))
        End Using
    End Sub
End Class
