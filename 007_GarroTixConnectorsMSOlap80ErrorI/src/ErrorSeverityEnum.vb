''' <summary>
''' Values run 0 to 5 in declared order. The Severity remarks on VirtualErrorInfoBase describe each
''' level.
''' </summary>
Public Enum ErrorSeverityEnum
    'severity:
    None = 0    'not an error; provided as example
    Internal    'non-functional error - either upgrade needs to be acquired or a programming error occurred. (Object not defined, etc.)
    Low         'Standard error (divide by zero, etc.)
    Standard    '"Could not resolve alter table because two users working with same table, please retry"
    High        'Catastrophic error (connectivity to critical resources has failed / non-responsive, possibility of data loss or corruption)
    Catastrophic
End Enum
