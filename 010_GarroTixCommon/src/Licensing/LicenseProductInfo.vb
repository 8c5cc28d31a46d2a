' LicenseProductInfo holds a product's identity, version, edition and links. It offers a dotted
' version string and a validity check that needs a non-blank ID and name. ToXml writes a
' ProductInfo element with one child per property, and FromXml reads the same child names back, so
' a round trip keeps every property. Edition is stored as its integer value, not its name.
Imports System.Xml.Linq

Namespace Licensing
    ''' <summary>
    ''' The product a licence is for; written into the licence XML as its ProductInfo element.
    ''' </summary>
    Public Class LicenseProductInfo
        Public Property ProductID As String = ""
        Public Property Name As String = ""
        Public Property Description As String = ""
        Public Property VersionMajor As Integer
        Public Property VersionMinor As Integer
        ''' <summary>
        ''' A product created without an edition counts as a trial edition.
        ''' </summary>
        Public Property Edition As License.ProductLevelEnum = License.ProductLevelEnum.TrialEdition
        Public Property Copyright As String = ""
        Public Property URL As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal ProductID As String, ByVal Name As String, ByVal Description As String, ByVal VersionMajor As Integer, ByVal VersionMinor As Integer, ByVal Edition As License.ProductLevelEnum, ByVal Copyright As String, ByVal URL As String)
            Me.ProductID = ProductID
            Me.Name = Name
            Me.Description = Description
            Me.VersionMajor = VersionMajor
            Me.VersionMinor = VersionMinor
            Me.Edition = Edition
            Me.Copyright = Copyright
            Me.URL = URL
        End Sub

        Public ReadOnly Property VersionString As String
            Get
                ' Major 2 and minor 10 give "2.10". There is no padding, so 2.1 and 2.10 are
                ' different strings.
                Return VersionMajor & "." & VersionMinor
            End Get
        End Property

        Public ReadOnly Property IsValid As Boolean
            Get
                ' Trim makes a value of spaces count as empty. Both the ID and the name must
                ' contain other characters.
                Return ProductID.Trim.Length > 0 And Name.Trim.Length > 0
            End Get
        End Property

        Public Function ToXml() As String
            ' Writing Edition as a number means the XML keeps working if enum members are renamed,
            ' but not if they are renumbered.
            Return New XElement("ProductInfo", New XElement("ID", ProductID), New XElement("Name", Name), New XElement("Description", Description),
                                New XElement("VersionMajor", VersionMajor), New XElement("VersionMinor", VersionMinor), New XElement("Edition", CInt(Edition)),
                                New XElement("Copyright", Copyright), New XElement("URL", URL)).ToString()
        End Function

        Public Sub FromXml(ByVal XmlString As String)
            ' Malformed XML throws here before any property changes. The root element's name is
            ' not checked.
            Dim X As XElement = XElement.Parse(XmlString)
            ' A missing text child yields Nothing. A missing or non-numeric version or edition
            ' child throws partway through, leaving the properties already read overwritten.
            ProductID = CStr(X.Element("ID"))
            Name = CStr(X.Element("Name"))
            Description = CStr(X.Element("Description"))
            VersionMajor = CInt(X.Element("VersionMajor"))
            VersionMinor = CInt(X.Element("VersionMinor"))
            ' The integer is cast without checking that it matches a defined ProductLevelEnum
            ' member.
            Edition = CType(CInt(X.Element("Edition")), License.ProductLevelEnum)
            Copyright = CStr(X.Element("Copyright"))
            URL = CStr(X.Element("URL"))
        End Sub
    End Class
End Namespace
