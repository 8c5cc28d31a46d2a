Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource

        ''' <summary>
        ''' 1 when the result's measures lie on the columns axis, else 0.
        ''' </summary>
        Private ReadOnly Property MeasuresOnColumns() As Integer
            Get
                If QueryTableResult Is Nothing Then Return 0
                If QueryTableResult.MeasuresAxisPosition = Orion.Core.MeasuresPositionEnum.MeasuresAreOnColumns Then Return 1
                Return 0
            End Get
        End Property

    End Class

    ''' <summary>
    ''' The table's optional features: ImplicitMinigraphs (1 on) lets the grid's mini graph menus
    ''' merge and configure mini graphs.
    ''' </summary>
    Public Class OrionFeature
        Public Shared ReadOnly Feature As New OrionFeature
        Public ImplicitMinigraphs As Integer = 1
    End Class

End Namespace
