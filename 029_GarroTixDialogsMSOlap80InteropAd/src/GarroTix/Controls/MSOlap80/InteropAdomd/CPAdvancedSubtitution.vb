Imports GarroTix.Dialogs.MSOlap80.InteropAdomd
Namespace Global.GarroTix.Controls.MSOlap80.InteropAdomd
Public Partial Class CPAdvancedSubtitution

End Class
End Namespace
