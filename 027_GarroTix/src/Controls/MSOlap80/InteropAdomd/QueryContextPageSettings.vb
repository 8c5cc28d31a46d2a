Namespace Controls.MSOlap80.InteropAdomd
    ''' <summary>
    ''' The page settings of a print document beyond the paper: header and footer text, the
    ''' company logo, and what the document includes. They are read from the printing settings
    ''' (My.Settings) when the document is made.
    ''' </summary>
    Public Class QueryContextPageSettings

        Public Property HeaderText As String
        Public Property FooterText As String
        Public Property HeaderAlignment As C1.C1Preview.AlignHorzEnum
        Public Property FooterAlignment As C1.C1Preview.AlignHorzEnum
        ''' <summary>The logo's image file; empty for none.</summary>
        Public Property CompanyLogo As String
        Public Property CompanyLogoAlignment As C1.C1Preview.ImageAlignHorzEnum
        Public Property IncludeObjectProperties As Boolean
        Public Property ShowTitlePage As Boolean

        Public Sub New()
            Dim settings As Global.GarroTix.My.MySettings = Global.GarroTix.My.MySettings.Default
            HeaderText = settings.PrintingHeaderText
            FooterText = settings.PrintingFooterText
            HeaderAlignment = ParseSetting(settings.PrintingHeaderAlignment, C1.C1Preview.AlignHorzEnum.Left)
            FooterAlignment = ParseSetting(settings.PrintingFooterAlignment, C1.C1Preview.AlignHorzEnum.Left)
            CompanyLogo = settings.PrintingCompanyLogo
            CompanyLogoAlignment = ParseSetting(settings.PrintingCompanyLogoPosition, C1.C1Preview.ImageAlignHorzEnum.Left)
            Boolean.TryParse(settings.PrintingIncludeObjectProperties, IncludeObjectProperties)
            ShowTitlePage = settings.PrintingShowTitlePage
        End Sub

        ''' <summary>
        ''' The settings store alignments as names in any letter case ("Left", "LEFT").
        ''' </summary>
        Private Shared Function ParseSetting(Of T As Structure)(ByVal value As String, ByVal defaultValue As T) As T
            Dim result As T
            If [Enum].TryParse(Of T)(value, True, result) Then Return result
            Return defaultValue
        End Function
    End Class
End Namespace
