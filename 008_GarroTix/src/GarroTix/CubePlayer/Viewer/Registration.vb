Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' What the program knows of its registration. Nothing here reads or makes a licence: the values
''' are those of an unregistered copy (the edition FormMain reports for it, no version, no trial,
''' master or free licence).
''' </summary>
Public Class Registration

    Public ReadOnly Property ProductEdition() As GarroTix.Common.Licensing.License.ProductLevelEnum
        Get
            Return GarroTix.Common.Licensing.License.ProductLevelEnum.CP2
        End Get
    End Property

    Public ReadOnly Property ProductVersion() As String
        Get
            Return ""
        End Get
    End Property

    Public ReadOnly Property IsTrialLicence() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsMasterLicence() As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property IsItFree() As Boolean
        Get
            Return False
        End Get
    End Property

End Class

End Namespace
