Namespace Licensing
Public Class LicenseInformationComplete

	Public Sub New(License as License)

		' This call is required by the Windows Form Designer.
		InitializeComponent()

		' Add any initialization after the InitializeComponent() call.
		LicenseInfo.License = License

	End Sub

	''' <summary>
	''' The embedded panel's OnClose request is what closes this form.
	''' </summary>
	Private Sub LicenseInfo_OnClose() Handles LicenseInfo.OnClose

		Me.Close()

	End Sub

End Class
End Namespace
