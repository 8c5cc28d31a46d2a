' Checks the facts derived from a licence built by Make, which fixes every field except the user
' mode, the customer and the registration date. A trial with Days_30 expires 30 days after its
' registration date, and its file name is the licence id followed by the platform in parentheses.
Imports Xunit
Imports GarroTix.Common.Licensing

Public Class LicenseTests
    Private Shared Function Make(userMode As License.LicenseUserModeEnum, customer As String, registered As Date) As License
        Return New License("CP-1", New String("K"c, 24), License.LicenseModeEnum.Standard, License.LicensePlatformEnum.Platform64Bit,
                           userMode, License.LicenseDurationEnum.Days_30, customer, #1/1/2026#, registered,
                           New LicenseProductInfo("P1", "Player", "", 3, 1, License.ProductLevelEnum.StandardEdition, "", ""),
                           New LicenseVendorInfo("Vendor", "", ""))
    End Function

    <Fact>
    Public Sub TrialLicenceExpiresAfterItsDurationAndNeedsARegistration()
        Dim trial = Make(License.LicenseUserModeEnum.Trial, "ACME", #3/1/2026#)
        Assert.True(trial.IsValid)
        Assert.True(trial.IsRegistered)
        Assert.Equal(#3/31/2026#, trial.ExpirationDate)
        Assert.Equal("CP-1 (64-bit).license", trial.LicenseFilename)
        ' Never registered (the 1900 date) or with no customer, it is not registered.
        Assert.False(Make(License.LicenseUserModeEnum.Trial, "ACME", #1/1/1900#).IsRegistered)
        ' A customer of only a space counts as none, and that makes even an unlimited licence
        ' invalid.
        Assert.False(Make(License.LicenseUserModeEnum.Unlimited, " ", #3/1/2026#).IsValid)
    End Sub
End Class
