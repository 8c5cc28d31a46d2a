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
    ' Names the upper parts use for the same languages; the neutral and unchanged ones take the default.
    LanguageEnumDefault = [Default]
    NoChange = [Default]
    None = [Default]
    Neutral = [Default]
    Unknown = [Default]
    LanguageEnglish = English
    en_US = English
    EngUs = English
    EN = English
    lgEN = English
    enumEnglish = English
    EnglishLanguage = English
    UseEnglish = English
    English_GB = English
    ENG = English
    HR = Croatian
    hr_HR = Croatian
    Croatia = Croatian
    LanguageCroatian = Croatian
    lgHR = Croatian
    enumCroatian = Croatian
    Croation = Croatian
    CroatianLanguage = Croatian
    Croat = Croatian
    FR = French
    fr_FR = French
    France = French
    LanguageFrench = French
    ES = Spanish
    Spain = Spanish
    Sp_SP = Spanish
    LanguageSpanish = Spanish
    DE = German
    Germany = German
    Ge_GE = German
    GR = German
    LanguageGerman = German
    ' The MDX popup's element finder names the default this way.
    VB = [Default]
End Enum

Public Interface ILocalization

    Property SelectedLanguage() As LanguageEnum
    Sub ResetLocalization()

End Interface
