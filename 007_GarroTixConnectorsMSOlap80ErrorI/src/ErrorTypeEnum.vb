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

    ' Names the other parts pass for the same kinds. Each is an alias of one kind above, so
    ' IsError and the Select Case branches on Type treat it as that kind.
    Info = Information
    Question = Information
    Non_Critical_Error = Warning
    ExceptionCaught = Exception
    Fatal = Exception
    Runtime_Error = Exception
    VBErrors = Exception
    ApplicationError = [Error]
    Application = [Error]
    Adomd = [Error]
    Assert = [Error]
    Cellset = [Error]
    Config = [Error]
    Configuration = [Error]
    ConfigurationError = [Error]
    Connecting = [Error]
    Core = [Error]
    dmApplicationError = [Error]
    dmError = [Error]
    Err = [Error]
    Error_Database = [Error]
    ErrorAlert = [Error]
    etServer = [Error]
    ettApplicationError = [Error]
    exAPPLICATION = [Error]
    ExecutionError = [Error]
    FileError = [Error]
    General = [Error]
    GridDisplay_Error = [Error]
    Internal_Error = [Error]
    InternalError = [Error]
    LogicError = [Error]
    OlapError = [Error]
    OnlineAnalyticalProccessing = [Error]
    Other = [Error]
    ParameterValueError = [Error]
    Parsing = [Error]
    Processing = [Error]
    ProgrammingErrorList = [Error]
    ServiceError = [Error]
    System = [Error]
    SystemDbError = [Error]
    UnknownError = [Error]
    UseInterface = [Error]
End Enum
