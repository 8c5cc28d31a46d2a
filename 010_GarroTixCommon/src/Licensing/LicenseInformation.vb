' Setting License stores the value and passes the same object to ctrlLicenseInfo.License.
Namespace Licensing
Class LicenseInformation

  Private mvarLicense As License
  Public Property License() As License
    Set(ByVal value As License)
      mvarLicense = value
      ctrlLicenseInfo.License = mvarLicense
    End Set
    Get
      Return mvarLicense
    End Get
  End Property
End Class
End Namespace
