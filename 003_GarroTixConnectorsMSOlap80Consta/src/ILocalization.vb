Public Enum LanguageEnum
    ''' <summary>
    ''' Shares 0 with English; converting 0 to text may give either name.
    ''' </summary>
    [Default] = 0
    English = 0
    Croatian = 1
    French = 2
    Spanish = 3
    German = 4
End Enum

Public Interface ILocalization

    Property SelectedLanguage() As LanguageEnum
    Sub ResetLocalization()

End Interface
