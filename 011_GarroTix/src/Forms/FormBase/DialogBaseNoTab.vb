' Base dialog form that sends clicks on its OK, Cancel and Help buttons to overridable methods,
' which are empty here for derived dialogs to fill in. One shared handler ignores any sender that
' is not exactly a SuperButton, and any SuperButton whose ButtonEnabled is False. It then picks
' the hook by comparing object references. mvarDialogOk starts False and is never set in this
' class, and DialogOk returns it.
Imports GarroTix.Controls.ControlBase
Namespace Forms.FormBase
Public Class DialogBaseNoTab
    Inherits System.Windows.Forms.Form


    Protected mvarDialogOk As Boolean

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' Runs only for an enabled cmdOK click; override it to act on OK.
    ''' </summary>
    Protected Overridable Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    Protected Overridable Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    Protected Overridable Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)
    End Sub

    Private Sub OnButtonClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click, cmdCancel.Click, cmdHelp.Click
        ' Compares the exact type name, so a subclass of SuperButton fails this test and its
        ' clicks are dropped.
        If MySender.GetType.FullName <> "GarroTix.Controls.ControlBase.SuperButton" Then
            Exit Sub
        End If
        '::::::::::::::::::::::::::::::::::::::
        '// Translate to SuperButton
        '::::::::::::::::::::::::::::::::::::::
        Dim superB As GarroTix.Controls.ControlBase.SuperButton
        superB = CType(MySender, GarroTix.Controls.ControlBase.SuperButton)
        '::::::::::::::::::::::::::::::::::::::
        '// Button Enabled ?
        '::::::::::::::::::::::::::::::::::::::
        If superB.ButtonEnabled = False Then Exit Sub
        '::::::::::::::::::::::::::::::::::::::
        '// Execute 
        '::::::::::::::::::::::::::::::::::::::
        'Evaluate Which button is clicked
        Dim vData As Boolean = True
        ' Select Case True runs the first Case whose reference test is True, which is the button
        ' that raised the event.
        Select Case vData
            Case superB Is cmdOK
                OnButtonOkClick(MySender, e)
            Case superB Is cmdCancel
                OnButtonCancelClick(MySender, e)
            Case superB Is cmdHelp
                OnButtonHelpClick(MySender, e)
        End Select
    End Sub

    Public Overridable ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property
End Class
End Namespace
