Namespace Controls.MSOlap80.InteropAdomd

    Partial Public Class CubePlayerTableSource

        ''' <summary>
        ''' The measures of the query the table operations started from, as the table style
        ''' keeps them under "TableOperationsQueryMeasures".
        ''' </summary>
        Public ReadOnly Property TableOperationsQueryMeasures() As String
            Get
                If IQueryTableStyle Is Nothing Then Return ""
                Return IQueryTableStyle.GetValue(Of String)("TableOperationsQueryMeasures")
            End Get
        End Property

    End Class

End Namespace
