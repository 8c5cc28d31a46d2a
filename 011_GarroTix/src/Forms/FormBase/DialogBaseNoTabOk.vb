Namespace Forms.FormBase

''' <summary>
''' Accept starts disabled, so derived dialogs must enable cmdOK themselves.
''' </summary>
Public Class DialogBaseNoTabOk
  Inherits Form

  Public Sub New()
    MyBase.New()

    'This call is required by the Windows Form Designer.
    InitializeComponent()

    'Add any initialization after the InitializeComponent() call

  End Sub

End Class

End Namespace
