Namespace Global.GarroTix.Strings

    ''' <summary>
    ''' The list of strings the OLAP model passes around (tuples, measure formats, display folders).
    ''' </summary>
    <Serializable()> Public Class CPStrings
        Inherits StringCollection

        Public ReadOnly Property StringsCount() As Integer
            Get
                Return Count
            End Get
        End Property
    End Class

End Namespace
