' The panel shows a licence as text in a label under an image box. Setting License rebuilds the
' text through the overridable Describe. The complete variant extends Describe with key and vendor
' lines and adds a Close button that only raises OnClose.
Namespace Licensing
    ''' <summary>
    ''' The panel of the licence information dialog: the licence image above the licence's product,
    ''' customer, mode and dates. With no licence it says so.
    ''' </summary>
    Public Class LicenseInfoControl
        Inherits UserControl

        Private mvarLicense As License
        Protected ReadOnly ImageBox As New PictureBox With {.Dock = DockStyle.Top, .Height = 120, .SizeMode = PictureBoxSizeMode.Zoom}
        Protected ReadOnly InfoText As New Label With {.Dock = DockStyle.Fill, .Padding = New Padding(8)}

        Public Sub New()
            ' Docking takes the last added control first, so the Top-docked image box claims its
            ' strip before the Fill label takes the rest. In the derived control, the Close button
            ' is added later still, so it takes the bottom edge before both.
            Controls.Add(InfoText)
            Controls.Add(ImageBox)
        End Sub

        Public Property LicenceImage As Image
            Get
                Return ImageBox.Image
            End Get
            Set(ByVal value As Image)
                ImageBox.Image = value
            End Set
        End Property

        Public Property License As License
            Get
                Return mvarLicense
            End Get
            Set(ByVal value As License)
                mvarLicense = value
                ' The text is built only when the property is assigned. Later changes to the same
                ' License object stay hidden until it is assigned again.
                InfoText.Text = Describe(value)
            End Set
        End Property

        Protected Overridable Function Describe(ByVal Value As License) As String
            If Value Is Nothing Then Return "No licence."
            ' Enum values appear by name, and the dates use the current culture's short date
            ' format.
            Return Value.ProductInfo.Name & " " & Value.ProductInfo.VersionString & " (" & Value.ProductInfo.Edition.ToString & ")" & vbNewLine &
                   "Licensed to: " & Value.CustomerName & vbNewLine &
                   "Licence: " & Value.LicenseID & ", " & Value.LicenseMode.ToString & ", " & Value.UserMode.ToString & vbNewLine &
                   "Registered on: " & Value.RegistrationDate.ToShortDateString & vbNewLine &
                   "Expires on: " & Value.ExpirationDate.ToShortDateString
        End Function
    End Class

    ''' <summary>
    ''' The licence panel of the complete licence dialog: adds the vendor and the key, and a Close
    ''' button that raises OnClose.
    ''' </summary>
    Public Class LicenseInfoCompleteControl
        Inherits LicenseInfoControl

        Public Event OnClose()

        Public Sub New()
            Dim CloseButton As New Button With {.Text = "&Close", .Dock = DockStyle.Bottom}
            ' The control closes nothing itself; the host decides what OnClose does.
            AddHandler CloseButton.Click, Sub() RaiseEvent OnClose()
            Controls.Add(CloseButton)
        End Sub

        Protected Overrides Function Describe(ByVal Value As License) As String
            ' With no licence, the text is just the base message, without key or vendor lines.
            If Value Is Nothing Then Return MyBase.Describe(Value)
            Return MyBase.Describe(Value) & vbNewLine & "Key: " & Value.Key & vbNewLine &
                   "Vendor: " & Value.VendorInfo.Name & ", " & Value.VendorInfo.Address & ", " & Value.VendorInfo.URL
        End Function
    End Class
End Namespace
