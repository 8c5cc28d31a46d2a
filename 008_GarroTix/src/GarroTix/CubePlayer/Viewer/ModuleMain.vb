Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' The program's start: creates the main window, runs its start-up sequence with the command-line
''' arguments (the splash screen is shown there) and then the window's message loop.
''' </summary>
Public Module ModuleMain

    ''' <summary>
    ''' The main window, set before its start-up sequence runs.
    ''' </summary>
    Public mainForm As FormMain

    ''' <summary>
    ''' No licence is read or written here, so the copy always runs unregistered.
    ''' </summary>
    Public IsRegistered As Boolean = False

    ''' <summary>
    ''' Read without a check by the edition code, so it always holds an object: with no licence,
    ''' the values of an unregistered copy.
    ''' </summary>
    Public Registration As New Registration()

    Public Sub Main(ByVal args() As String)
        System.Windows.Forms.Application.EnableVisualStyles()
        AddHandler System.Windows.Forms.Application.Idle, AddressOf GiveBackFormsOfHiddenDialogs
        mainForm = New FormMain()
        mainForm.StartUpSequence(args)
        ' A start-up that ends the program (ForceExit) has already closed the window.
        If Not mainForm.IsDisposed Then System.Windows.Forms.Application.Run(mainForm)
    End Sub

    Private ReadOnly ModalDialogsField As Reflection.FieldInfo = GetType(Form).GetField("modal_dialogs", Reflection.BindingFlags.Static Or Reflection.BindingFlags.NonPublic)
    Private ReadOnly DisabledByDialogField As Reflection.FieldInfo = GetType(Form).GetField("disabled_by_showdialog", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)

    ''' <summary>
    ''' Mono: a dialog shown with ShowDialog that closes itself with Me.Hide() ends the call, but the
    ''' forms it disabled (the main window among them) stay disabled: Mono gives them back only when
    ''' the dialog is closed, .NET also when it is hidden. When the program is idle, each hidden
    ''' dialog gives them back here as Mono's close does, once no dialog opened after it is still
    ''' shown. Non-modal forms are not in Mono's list of dialogs; on .NET the fields do not exist.
    ''' </summary>
    Friend Sub GiveBackFormsOfHiddenDialogs(ByVal sender As Object, ByVal e As EventArgs)
        If ModalDialogsField Is Nothing OrElse DisabledByDialogField Is Nothing Then Return
        Dim dialogs As ArrayList = CType(ModalDialogsField.GetValue(Nothing), ArrayList)
        For i As Integer = dialogs.Count - 1 To 0 Step -1
            Dim dialog As Form = CType(dialogs(i), Form)
            ' A dialog its caller never disposes (a hidden one, or the form of the FolderBrowserDialog
            ' a Browse... button shows) would be disposed on the finalizer thread, where Mono lays out
            ' its owner, throws and ends the program: each one is kept from it while it is shown.
            GC.SuppressFinalize(dialog)
            If dialog.Visible Then Return
            Dim disabled As ArrayList = CType(DisabledByDialogField.GetValue(dialog), ArrayList)
            For Each f As Form In disabled
                f.Enabled = True
            Next
            disabled.Clear()
            dialogs.RemoveAt(i)
        Next
    End Sub

End Module

End Namespace
