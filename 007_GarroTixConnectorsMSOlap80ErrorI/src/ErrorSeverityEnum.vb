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

    ' Names the other parts pass for the same levels, each an alias of one level above.
    Information = None
    Warning = Low
    Error_Low = Low
    Exclamation = Low
    Retry = Low
    [Error] = Standard
    Err = Standard
    esERROR = Standard
    ErrorSeverity3 = Standard
    Exception = Standard
    Faulted = Standard
    Harmful = Standard
    dmUnexpectedError = Standard
    Critic = High
    Critical = High
    ESCritical = High
    essCritical = High
    esVeryImportant = High
    HighError = High
    MajorIssue = High
    Severe = High
    SevereError = High
    Fatal = Catastrophic
    FatalError = Catastrophic
End Enum
