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
    ''' the dialog is closed, .NET also when it is hidden. Each hidden dialog gives them back here as
    ''' Mono's close does, once no dialog opened after it is still shown: as soon as it hides (a shown
    ''' dialog calls this again when its visibility changes), else when the program is idle. The
    ''' keyboard then goes back to the control that had it, the innermost active control of the
    ''' main window's active document when the main window or that document owns the dialog, as
    ''' .NET's activation of the owner does: on Mono it is left nowhere once the
    ''' dialog's handle is destroyed, and a click does not bring it back (Mono moves the keyboard on
    ''' a click only within a window that has it). Non-modal forms are not in Mono's list of
    ''' dialogs; on .NET the fields do not exist.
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
            If dialog.Visible Then
                RemoveHandler dialog.VisibleChanged, AddressOf GiveBackFormsOfHiddenDialogs
                AddHandler dialog.VisibleChanged, AddressOf GiveBackFormsOfHiddenDialogs
                Return
            End If
            Dim disabled As ArrayList = CType(DisabledByDialogField.GetValue(dialog), ArrayList)
            For Each f As Form In disabled
                f.Enabled = True
            Next
            disabled.Clear()
            dialogs.RemoveAt(i)
            ' The keyboard goes to the active document only, from its owner or from the main window:
            ' the docking panel makes a document active without moving the keyboard, so the main
            ' window's own active control may stand in another document, and focus there would make
            ' that one active.
            Dim document As Form = If(mainForm Is Nothing OrElse mainForm.DockingManager.ActiveDocument Is Nothing, Nothing, mainForm.DockingManager.ActiveDocument.DockHandler.Form)
            Dim keyboard As Control = If(dialog.Owner Is mainForm OrElse dialog.Owner Is document, document, Nothing)
            While TypeOf keyboard Is ContainerControl AndAlso CType(keyboard, ContainerControl).ActiveControl IsNot Nothing
                keyboard = CType(keyboard, ContainerControl).ActiveControl
            End While
            If keyboard IsNot Nothing Then keyboard.Focus()
        Next
    End Sub

End Module

End Namespace
