' Sends the rank display of the partial QueryStaticResult class through one private entry point,
' which passes the target grid on to ShowRankDataFast_1.
Option Strict On
Option Explicit On

Imports GarroTix.CP3.Expressions
Imports GarroTix.Controls.ControlBase
Imports GarroTix.Connectors.SharedExpressions
Imports C1.Win.C1Chart
Imports System.Windows.Forms
Imports System.Drawing
Imports GarroTix.Common.Tooltips
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.Utility
Imports System.Math
Imports GarroTix.ApplicationFramework.Grids
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.DimensionSource
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Providers
Imports C1.C1Excel
Imports C1.Win.C1FlexGrid

Namespace Connectors.MSOlap80.AdomdInterop.QueryContext

    Partial Public Class QueryStaticResult
        Implements ITableResult

#Region "Rank"

        ''' <summary>
        ''' Takes the grid ByRef but does no work of its own; whatever is shown comes from the
        ''' callee.
        ''' </summary>
        Private Sub ShowRankData(ByRef MyGridControl As C1.Win.C1FlexGrid.C1FlexGrid)
            ' The second argument is always Nothing on this path.
            ShowRankDataFast_1(MyGridControl, Nothing)
        End Sub

#End Region

    End Class
End Namespace
