''' <summary>
''' Order matters. IsError treats every value above Information as an error, so a new member's
''' position decides whether Add queues it.
''' </summary>
Public Enum ErrorTypeEnum
    'type:
    None = 0    'not an error; provided as example
    Information
    Warning
    [Error]
    Exception
End Enum
