' Base dialog form that routes clicks on its OK, Cancel and Help buttons to empty overridable
' hooks, and reports the protected mvarDialogOk flag through DialogOk so derived dialogs decide
' the outcome.
Option Strict On
Option Explicit On 


Namespace Forms.FormBase

Public Class DialogBaseTab2
	Inherits System.Windows.Forms.Form



#Region "Member variables"

	''' <summary>
	''' Stays False unless a derived dialog sets it, typically in its OK hook.
	''' </summary>
	Protected mvarDialogOk As Boolean

#End Region

#Region "Constructors and destructors"

	Public Sub New()
		MyBase.New()

		'This call is required by the Windows Form Designer.
		InitializeComponent()

	End Sub

	Protected Overridable Sub OnButtonOkClick(ByVal MySender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub OnButtonCancelClick(ByVal MySender As Object, ByVal e As EventArgs)

	End Sub

	Protected Overridable Sub OnButtonHelpClick(ByVal MySender As Object, ByVal e As EventArgs)

	End Sub

	Private Sub OnButtonClick( _
		ByVal MySender As Object, _
		ByVal e As EventArgs) _
			Handles cmdCancel.Click, cmdOK.Click, cmdHelp.Click

		Dim lButton As GarroTix.Controls.ControlBase.SuperButton

		' The exact full type name must match, so a subclass of SuperButton is ignored here.
		If Not MySender.GetType.FullName = "GarroTix.Controls.ControlBase.SuperButton" Then
			Return
		End If

		lButton = CType(MySender, GarroTix.Controls.ControlBase.SuperButton)

		' Clicks on buttons with ButtonEnabled False are dropped, so no hook runs for them.
		If Not lButton.ButtonEnabled Then
			Return
		End If

		Select Case True
			Case lButton Is cmdOK
				OnButtonOkClick(MySender, e)

			Case lButton Is cmdCancel
				OnButtonCancelClick(MySender, e)

			Case lButton Is cmdHelp
				OnButtonHelpClick(MySender, e)

		End Select

	End Sub

#End Region

#Region "Public properties"

	Public Overridable ReadOnly Property DialogOk() As Boolean
		Get
			Return mvarDialogOk
		End Get
	End Property

#End Region

	''' <summary>
	''' Empty hook for tab selection changes, for derived forms to override.
	''' </summary>
	Protected Overridable Sub OntabMainSelectionChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles tabMain.SelectionChanged

	End Sub

End Class

End Namespace
