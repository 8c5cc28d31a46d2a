Namespace Dialogs.MSOlap80.InteropAdomd
    ''' <summary>
    ''' Message dialog of the designer; QueryDesignerDataSource's level pickers declare one and
    ''' show their messages with MessageBox.
    ''' </summary>
    Public Class MessageBoxDialogForm
        Inherits System.Windows.Forms.Form
    End Class
End Namespace
