' Base property explorer form whose constructor calls PrepareIcons, an empty hook for derived
' forms.
Namespace Forms.MSOlap80.AdomdControlBase
Public Class FormDCPropertyExplorer

#Region " Form Creation/Destruction "

    Public Sub New()
        InitializeComponent()
        PrepareIcons()
    End Sub

    Protected Overridable Sub PrepareIcons()

    End Sub

#End Region


End Class
End Namespace
