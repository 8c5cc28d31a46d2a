' Exposes a fixed flag that always reports the build as stable.
Namespace Version
Public Class VersionSwitch
    Public Shared ReadOnly Property IsStableVersion() As Boolean
        Get
            Return True
        End Get
    End Property
End Class
End Namespace
