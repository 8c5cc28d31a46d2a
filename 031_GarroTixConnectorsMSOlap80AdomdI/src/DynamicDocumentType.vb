''' <summary>
''' Document kinds are coded 0 to 2, then Normal 3 counting up to DynamicDocumentReport 9.
''' </summary>
Public Enum DynamicDocumentType
    Registered = 0
    Existing = 1
    Repository = 2
    Normal
    Standard
    Local
    Temporary
    None
    DynamicDocument
    DynamicDocumentReport
End Enum
