' LicenseVendorInfo holds the vendor's name, address and URL, counts as valid when the name has
' non-blank text, and converts to and from a VendorInfo element with Name, Address and URL
' children.
Imports System.Xml.Linq

Namespace Licensing
    ''' <summary>
    ''' The vendor that issued a licence; written into the licence XML as its VendorInfo element.
    ''' </summary>
    Public Class LicenseVendorInfo
        Public Property Name As String = ""
        Public Property Address As String = ""
        Public Property URL As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal Name As String, ByVal Address As String, ByVal URL As String)
            Me.Name = Name
            Me.Address = Address
            Me.URL = URL
        End Sub

        Public ReadOnly Property IsValid As Boolean
            Get
                Return Name.Trim.Length > 0
            End Get
        End Property

        Public Function ToXml() As String
            Return New XElement("VendorInfo", New XElement("Name", Name), New XElement("Address", Address), New XElement("URL", URL)).ToString()
        End Function

        Public Sub FromXml(ByVal XmlString As String)
            ' The root element's name is not checked. A missing child sets its property to
            ' Nothing.
            Dim X As XElement = XElement.Parse(XmlString)
            Name = CStr(X.Element("Name"))
            Address = CStr(X.Element("Address"))
            URL = CStr(X.Element("URL"))
        End Sub
    End Class
End Namespace
