''' <summary>
''' Chooses where ErrorLogQueue sends queued errors and which constructor parameters it reads.
''' </summary>
Public Enum ErrorLogTargetEnum
    File
    WindowsLog
    Database
    Application
End Enum
