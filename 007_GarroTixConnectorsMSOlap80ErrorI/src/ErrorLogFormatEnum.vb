''' <summary>
''' Chooses how queued errors are rendered when written to a log file.
''' </summary>
Public Enum ErrorLogFormatEnum
    Text
    XML
    Html
End Enum
