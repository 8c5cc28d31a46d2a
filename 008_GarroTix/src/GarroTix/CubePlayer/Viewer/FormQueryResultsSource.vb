Namespace GarroTix.CubePlayer.Viewer

    Partial Public Class FormQueryResultsSource
        Inherits GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource
        Implements GarroTix.Utility.Documents.ISavableDocument

#Region " Implementing interface GarroTix.Utility.Documents.ISavableDocument "

        ''' <summary>
        ''' Defaults to False, so a document is not treated as short format until set.
        ''' </summary>
        Private bIsFormatShort As Boolean

        ''' <summary>
        ''' Setter only stores the flag; nothing else reacts to it here.
        ''' </summary>
        Public Property IsFormatShort() As Boolean
            Get
                Return bIsFormatShort
            End Get
            Set(ByVal value As Boolean)
                bIsFormatShort = value
            End Set
        End Property

#End Region


    End Class

End Namespace
