''' <summary>
''' Holds one error entry as ErrorLogQueue stores it. Add enqueues the ToStructure result only when
''' IsError is True. Entries are later rendered by ToText, ToXML or ToHtml, depending on the chosen
''' format.
''' </summary>
Public Interface IErrorInfoBase
    ReadOnly Property IsError() As Boolean
    ReadOnly Property WorkstationName() As String
    ReadOnly Property Username() As String
    ReadOnly Property ApplicationName() As String
    ReadOnly Property DateTime() As Date
    ReadOnly Property UserID() As String
    ReadOnly Property Type() As ErrorTypeEnum
    ReadOnly Property Severity() As ErrorSeverityEnum
    ReadOnly Property Number() As Integer
    ReadOnly Property Description() As String
    ReadOnly Property Source() As String
    ReadOnly Property ModuleName() As String
    ReadOnly Property ProcedureName() As String
    ReadOnly Property StackTrace() As String
    Property HelpFile() As String
    Property HelpContext() As Long

    ''' <summary>
    ''' Windows log output and Text file output both pass the queue's own target here.
    ''' </summary>
    Function ToText(ByVal LogTarget As ErrorLogTargetEnum) As String
    Function ToHtml() As String
    Function ToXML() As String
    Function ToStructure() As IErrorInfoBase
End Interface
