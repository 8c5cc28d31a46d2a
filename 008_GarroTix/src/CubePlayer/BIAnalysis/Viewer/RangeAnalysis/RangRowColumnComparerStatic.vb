' Orders C1FlexGrid rows by the numeric user data held in one column, so a grid can be sorted by
' ascending or descending value. The grid, column and sort mode are fixed at construction. Compare
' reads each row's user data through the row's index. It turns a Double, an AdomdClient Cell or a
' numeric QueryTableCell into a Double. Rows with equal values, or any pair under a sort mode
' other than the two handled, keep their grid order by index.
Imports SPCN = GarroTix.Connectors.MSOlap80.AdomdInterop

Namespace CubePlayer.BIAnalysis.Viewer.RangeAnalysis

Public Class RangRowColumnComparerStatic
    Implements IComparer


#Region "   Class variables   "

    ''' <summary>
    ''' Grid whose user data is read on every comparison, so changes to that data between calls
    ''' change the results.
    ''' </summary>
    Private mvarGrid As C1.Win.C1FlexGrid.C1FlexGrid
    Private mvarSortMode As SPCN.QueryContext.SortModeEnum
    Private mvarColumn As Integer

#End Region

#Region "   Constructors   "

    Public Sub New(ByRef MyGrid As C1.Win.C1FlexGrid.C1FlexGrid, ByVal MyColumn As Integer, ByVal MySortMode As SPCN.QueryContext.SortModeEnum)
        mvarGrid = MyGrid
        mvarColumn = MyColumn
        mvarSortMode = MySortMode
    End Sub

#End Region


#Region "   Class methods   "
    Public Function Compare(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare

        'Criterio
        'Valuto la prima riga Y è minore di X

        Dim Indexx As Integer = CType(x, C1.Win.C1FlexGrid.Row).Index
        Dim Indexy As Integer = CType(y, C1.Win.C1FlexGrid.Row).Index
        Dim MyValuey As Double = 0
        Dim MyValuex As Double = 0
        ' Missing user data on either row returns Nothing, which becomes 0 for an Integer result,
        ' so that pair counts as equal.
        If mvarGrid.GetUserData(Indexx, mvarColumn) Is Nothing Then Return Nothing
        If mvarGrid.GetUserData(Indexy, mvarColumn) Is Nothing Then Return Nothing

        ' A Cell whose Value is Nothing, or a QueryTableCell that is not numeric, leaves the value
        ' at 0, so it sorts as zero.
        If mvarGrid.GetUserData(Indexx, mvarColumn).GetType Is GetType(Double) Then
            MyValuex = CType(mvarGrid.GetUserData(Indexx, mvarColumn), Double)
        ElseIf mvarGrid.GetUserData(Indexx, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
            If CType(mvarGrid.GetUserData(Indexx, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value Is Nothing = False Then
                MyValuex = CDbl(CType(mvarGrid.GetUserData(Indexx, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value)
            End If
        ElseIf mvarGrid.GetUserData(Indexx, mvarColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
            If CType(mvarGrid.GetUserData(Indexx, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).IsNumericCell = True Then
                MyValuex = CDbl(CType(mvarGrid.GetUserData(Indexx, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).ValueOriginal)
            End If
        Else
            ' Any other user data type ends the comparison with 0, treating the pair as equal.
            Return Nothing
        End If

        If mvarGrid.GetUserData(Indexy, mvarColumn).GetType Is GetType(Double) Then
            MyValuey = CType(mvarGrid.GetUserData(Indexy, mvarColumn), Double)
        ElseIf mvarGrid.GetUserData(Indexy, mvarColumn).GetType Is GetType(Microsoft.AnalysisServices.AdomdClient.Cell) Then
            If CType(mvarGrid.GetUserData(Indexy, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value Is Nothing = False Then
                MyValuey = CDbl(CType(mvarGrid.GetUserData(Indexy, mvarColumn), Microsoft.AnalysisServices.AdomdClient.Cell).Value)
            End If
        ElseIf mvarGrid.GetUserData(Indexy, mvarColumn).GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell) Then
            If CType(mvarGrid.GetUserData(Indexy, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).IsNumericCell = True Then
                MyValuey = CDbl(CType(mvarGrid.GetUserData(Indexy, mvarColumn), GarroTix.Connectors.MSOlap80.AdomdInterop.QueryContext.QueryTableCell).ValueOriginal)
            End If
        Else
            Return Nothing
        End If


        ' Example: with ColumnAsc, x at 5 and y at 3 returns 1, so x goes after y. ColumnDesc
        ' returns -1 for the same pair.
        Select Case mvarSortMode
            Case SPCN.QueryContext.SortModeEnum.ColumnAsc
                If MyValuex > MyValuey Then Return 1
                If MyValuex < MyValuey Then Return -1
            Case SPCN.QueryContext.SortModeEnum.ColumnDesc
                If MyValuex < MyValuey Then Return 1
                If MyValuex > MyValuey Then Return -1
        End Select

        ' Tie-break by row index: equal values on rows 4 and 7 give -3, keeping row 4 first, so
        ' two rows that reach this line never compare as equal.
        Return Indexx - Indexy
    End Function

#End Region

End Class

End Namespace
