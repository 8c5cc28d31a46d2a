''' <summary>
''' Static report kinds are coded 0 to 2, and Normal takes 3.
''' </summary>
Public Enum StaticReportType
    Registered = 0
    Existing = 1
    Repository = 2
    Normal
End Enum
