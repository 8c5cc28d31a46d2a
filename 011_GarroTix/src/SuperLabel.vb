''' <summary>Meta data for the <see cref="SuperLabel" /> class.</summary>
Public Class SuperLabel

#Region "Constructor"

    ''' <summary>Creates an instance of the <see cref="SuperLabel" /> class.</summary>
    Public Sub New()
        ' Required control designer support
        InitializeComponent()
    End Sub

#End Region

End Class
