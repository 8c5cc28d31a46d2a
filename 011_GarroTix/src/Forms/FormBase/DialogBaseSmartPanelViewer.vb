' Routes clicks from the OK, Cancel and Help buttons to overridable handlers, and exposes the
' protected mvarDialogOk flag read-only through DialogOk.
Imports System.ComponentModel
Imports System.Resources
Imports GarroTix.Controls.ControlBase

Namespace Forms.FormBase
Public Class DialogBaseSmartPanelViewer

#Region "Inherits Form" '' Clase Padre ''

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Defaults to False, and nothing here assigns it, so DialogOk stays False unless a derived
    ''' class sets it.
    ''' </summary>
    Protected mvarDialogOk As Boolean

    ''' <summary>
    ''' Empty here, so a click does nothing unless a derived dialog overrides this.
    ''' </summary>
    Protected Overridable Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    Protected Overridable Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub OnButtonClick(ByVal MySender As Object, ByVal e As System.EventArgs) Handles cmdCancel.Click, cmdOK.Click, cmdHelp.Click
        ' Matches the exact type name, so subclasses of SuperButton are ignored and the cast below
        ' cannot fail.
        If MySender.GetType.FullName <> "GarroTix.Controls.ControlBase.SuperButton" Then Exit Sub

        Dim MyButton As SuperButton = CType(MySender, SuperButton)

        ' Clicks on a button whose ButtonEnabled is False stop here.
        If Not MyButton.ButtonEnabled Then
            Exit Sub
        End If

        ' Each branch tests reference identity, and a sender that matches none does nothing.
        Select Case True

            Case MyButton Is cmdOK
                OnButtonOkClick(MySender, e)
            Case MyButton Is cmdCancel
                OnButtonCancelClick(MySender, e)
            Case MyButton Is cmdHelp
                OnButtonHelpClick(MySender, e)

        End Select

    End Sub

    ''
    ''if commands Dialogbox see dialogBase
    ''
    Public Overridable ReadOnly Property DialogOk() As Boolean
        Get
            Return mvarDialogOk
        End Get
    End Property

End Class
End Namespace
