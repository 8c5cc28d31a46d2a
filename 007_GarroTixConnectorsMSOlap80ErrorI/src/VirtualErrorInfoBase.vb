''' <summary>
''' Base error record. Every constructor captures the call stack, the calling procedure and the
''' local time when the object is created.
''' </summary>
Public MustInherit Class VirtualErrorInfoBase
    Implements IErrorInfoBase

    ''' <summary>
    ''' Public field behind ErrorLogQueue. Assigning either one registers the shared queue, and
    ''' assigning Nothing clears it.
    ''' </summary>
    Public Shared StandardErrorLogQueue As ErrorLogQueue

    ' Property Variables:
    Private mvarApplicationName As String
    Private mvarUsername As String
    Private mvarWorkstationName As String
    Private mvarUserID As String
    Private mvarDateTime As Date
    Private mvarType As ErrorTypeEnum
    Private mvarSeverity As ErrorSeverityEnum
    Private mvarNumber As Integer
    Private mvarStackTrace As String
    Private mvarDescription As String
    Private mvarModuleName As String
    Private mvarProcedureName As String
    Private mvarSource As String
    Private mvarHelpFile As String
    Private mvarHelpContext As Long

    ''' <summary>
    ''' Standard error log queue - used by all derived error classes if available
    ''' </summary>
    Public Shared Property ErrorLogQueue() As ErrorLogQueue
        Get
            Return StandardErrorLogQueue
        End Get
        Set(ByVal Value As ErrorLogQueue)
            StandardErrorLogQueue = Value
        End Set
    End Property

    ''' <summary>
    ''' Whether or not the standard error log queue has been registered
    ''' </summary>
    Public Shared ReadOnly Property IsLogEnabled() As Boolean
        Get
            ' A Nothing shared queue means logging is off. Nothing in this class creates one.
            Return Not (StandardErrorLogQueue Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Whether or not the error type indicates a failure (anything above Information)
    ''' </summary>
    Public ReadOnly Property IsError() As Boolean Implements IErrorInfoBase.IsError
        Get
            ' Depends on enum order. Warning, Error and Exception count as errors; None and
            ' Information do not.
            Return (mvarType > ErrorTypeEnum.Information)
        End Get
    End Property

    ''' <summary>
    ''' Name of the application that generated the calling procedure (optional)
    ''' </summary>
    Public ReadOnly Property ApplicationName() As String Implements IErrorInfoBase.ApplicationName
        Get
            Return mvarApplicationName
        End Get
    End Property

    ''' <summary>
    ''' System Username
    ''' </summary>
    Public ReadOnly Property Username() As String Implements IErrorInfoBase.Username
        Get
            Return mvarUsername
        End Get
    End Property

    ''' <summary>
    ''' Name of the Windows workstation (machine) that generated the problem
    ''' </summary>
    Public ReadOnly Property WorkstationName() As String Implements IErrorInfoBase.WorkstationName
        Get
            Return mvarWorkstationName
        End Get
    End Property

    ''' <summary>
    ''' The UserID the generated the problem
    ''' </summary>
    Public ReadOnly Property UserID() As String Implements IErrorInfoBase.UserID
        Get
            Return mvarUserID
        End Get
    End Property

    ''' <summary>
    ''' Timestamp of event
    ''' </summary>
    Public ReadOnly Property [DateTime]() As Date Implements IErrorInfoBase.DateTime
        Get
            Return mvarDateTime
        End Get
    End Property

    ''' <summary>
    ''' Type of the error (information, warning, error or exception)
    ''' </summary>
    Public ReadOnly Property Type() As ErrorTypeEnum Implements IErrorInfoBase.Type
        Get
            Return mvarType
        End Get
    End Property

    ''' <summary>
    ''' Severity of target error
    ''' </summary>
    ''' <remarks>
    ''' Standard behavior associated with severity:
    ''' 
    ''' 0: None: Success
    ''' 1: Internal: Minor (replaceable / functional substitutions, etc.)
    ''' 2: Low: Standard error (divide by zero, etc.)
    ''' 3: Standard: Standard error with possible functionality loss ("Could not resolve alter table because two users working with same table, please retry - etc.)
    ''' 4: High: Catastrophic error, possibility of data loss or corruption (Could not open COM component / no call provided to commit transaction, etc.)
    ''' 5: Catastrophic: break everything.  
    ''' </remarks>
    Public ReadOnly Property Severity() As ErrorSeverityEnum Implements IErrorInfoBase.Severity
        Get
            Return mvarSeverity
        End Get
    End Property

    ''' <summary>
    ''' Error number
    ''' </summary>
    Public ReadOnly Property Number() As Integer Implements IErrorInfoBase.Number
        Get
            Return mvarNumber
        End Get
    End Property

    ''' <summary>
    ''' Stack trace for the current error
    ''' </summary>
    Public ReadOnly Property StackTrace() As String Implements IErrorInfoBase.StackTrace
        Get
            Return mvarStackTrace
        End Get
    End Property

    ''' <summary>
    ''' Description of the current error
    ''' </summary>
    Public ReadOnly Property Description() As String Implements IErrorInfoBase.Description
        Get
            Return mvarDescription
        End Get
    End Property

    ''' <summary>
    ''' Module that the error will occur during
    ''' </summary>
    ''' <remarks>
    ''' Do not include [Private][Friend][Public] or [Function]/[Sub] within the statement.
    ''' </remarks>
    Public ReadOnly Property ModuleName() As String Implements IErrorInfoBase.ModuleName
        Get
            Return mvarModuleName
        End Get
    End Property

    ''' <summary>
    ''' Name of the procedure that generated the problem
    ''' </summary>
    Public ReadOnly Property ProcedureName() As String Implements IErrorInfoBase.ProcedureName
        Get
            Return mvarProcedureName
        End Get
    End Property

    ''' <summary>
    ''' Name of the software component where the error occurs
    ''' </summary>
    Public ReadOnly Property Source() As String Implements IErrorInfoBase.Source
        Get
            Return mvarSource
        End Get
    End Property

    ''' <summary>
    ''' Filename of the custom HelpFile that contains explanations for custom errors.
    ''' </summary>
    Public Property HelpFile() As String Implements IErrorInfoBase.HelpFile
        Get
            Return mvarHelpFile
        End Get
        Set(ByVal Value As String)
            mvarHelpFile = Value
        End Set
    End Property

    ''' <summary>
    ''' The context ID for a topic in a Help File or custom component within an application as defined by HelpFile
    ''' </summary>
    Public Property HelpContext() As Long Implements IErrorInfoBase.HelpContext
        Get
            Return mvarHelpContext
        End Get
        Set(ByVal Value As Long)
            mvarHelpContext = Value
        End Set
    End Property

    Public MustOverride Function ToHtml() As String Implements IErrorInfoBase.ToHtml

    Public MustOverride Function ToText(ByVal LogTarget As ErrorLogTargetEnum) As String Implements IErrorInfoBase.ToText

    Public MustOverride Function ToXML() As String Implements IErrorInfoBase.ToXML

    ''' <summary>
    ''' Derived classes return the object that ErrorLogQueue.Add stores instead of this instance.
    ''' </summary>
    Public MustOverride Function ToStructure() As IErrorInfoBase Implements IErrorInfoBase.ToStructure

    ''' <summary>
    ''' Constructors without identity arguments take machine and user name from Environment.
    ''' ApplicationName and UserID stay Nothing.
    ''' </summary>
    Public Sub New(ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Number As Integer, ByVal Description As String, ByVal ModuleName As String, ByVal Source As String)
        Dim stackFrame As StackTrace

        ' True asks for file and line numbers, which appear only when debug symbols are available.
        stackFrame = New StackTrace(True)

        ' Frame 0 is this constructor and frame 1 is normally the derived constructor. The offsets
        ' in both helpers assume exactly one derived constructor level, and adding a layer shifts
        ' them.
        mvarStackTrace = BuildStackTrace(stackFrame)
        mvarProcedureName = GetProcedureName(stackFrame)
        ' Local time, not UTC.
        mvarDateTime = Now
        mvarWorkstationName = Environment.MachineName
        mvarUsername = Environment.UserName

        mvarType = Type
        mvarSeverity = Severity
        mvarNumber = Number

        mvarDescription = Description
        mvarModuleName = ModuleName
        mvarSource = Source
    End Sub

    ''' <summary>
    ''' Identity values are stored exactly as passed, including Nothing.
    ''' </summary>
    Public Sub New(ByVal ApplicationName As String, ByVal Username As String, ByVal WorkstationName As String, ByVal UserID As String, _
        ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Number As Integer, _
        ByVal Description As String, ByVal ModuleName As String, ByVal Source As String)
        Dim stackFrame As StackTrace

        stackFrame = New StackTrace(True)

        mvarStackTrace = BuildStackTrace(stackFrame)
        mvarProcedureName = GetProcedureName(stackFrame)
        mvarDateTime = Now

        mvarApplicationName = ApplicationName
        mvarUsername = Username
        mvarWorkstationName = WorkstationName
        mvarUserID = UserID

        mvarType = Type
        mvarSeverity = Severity
        mvarNumber = Number

        mvarDescription = Description
        mvarModuleName = ModuleName
        mvarSource = Source
    End Sub

    ''' <summary>
    ''' Exception-based constructors. Number and help data come from the VB Err object rather than
    ''' from Exception, so they hold whatever the runtime last recorded.
    ''' </summary>
    Public Sub New(ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Exception As Exception, ByVal ModuleName As String)
        Dim stackFrame As StackTrace

        stackFrame = New StackTrace(True)

        mvarStackTrace = BuildStackTrace(stackFrame)
        mvarProcedureName = GetProcedureName(stackFrame)
        mvarDateTime = Now
        mvarWorkstationName = Environment.MachineName
        mvarUsername = Environment.UserName

        mvarType = Type
        mvarSeverity = Severity

        ' With a Nothing exception, Number stays 0 and Description, Source and HelpFile stay
        ' Nothing.
        If Not Exception Is Nothing Then
            mvarNumber = Err.Number
            mvarDescription = Exception.Message
            ' Only one level of inner exception is appended. Example: "Outer" & CrLf & "Inner"; a
            ' deeper InnerException is dropped.
            If Not (Exception.InnerException Is Nothing) Then
                mvarDescription &= ControlChars.CrLf
                mvarDescription &= Exception.InnerException.Message
            End If
            mvarSource = Exception.Source
            mvarHelpFile = Err.HelpFile
            mvarHelpContext = Err.HelpContext
        End If

        mvarModuleName = ModuleName
    End Sub

    ''' <summary>
    ''' Same as the exception constructor above, but identity values come from the caller instead of
    ''' Environment.
    ''' </summary>
    Public Sub New(ByVal ApplicationName As String, ByVal Username As String, ByVal WorkstationName As String, ByVal UserID As String, _
        ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Exception As Exception, ByVal ModuleName As String)
        Dim stackFrame As StackTrace
        stackFrame = New StackTrace(True)

        mvarStackTrace = BuildStackTrace(stackFrame)
        mvarProcedureName = GetProcedureName(stackFrame)
        mvarDateTime = Now

        mvarApplicationName = ApplicationName
        mvarUsername = Username
        mvarWorkstationName = WorkstationName
        mvarUserID = UserID

        mvarType = Type
        mvarSeverity = Severity

        If Not Exception Is Nothing Then
            mvarNumber = Err.Number
            mvarDescription = Exception.Message
            If Not (Exception.InnerException Is Nothing) Then
                mvarDescription &= ControlChars.CrLf
                mvarDescription &= Exception.InnerException.Message
            End If
            mvarSource = Exception.Source
            mvarHelpFile = Err.HelpFile
            mvarHelpContext = Err.HelpContext
        End If

        mvarModuleName = ModuleName
    End Sub

    ' takes the current stack trace (skipping the frames of this class) and builds a readable string from it
    Private Function BuildStackTrace(ByVal StackTrace As StackTrace) As String
        Dim index As Integer
        Dim stackBuilder As System.Text.StringBuilder

        stackBuilder = New System.Text.StringBuilder
        ' Skips frames 0 and 1 and the three outermost frames, numbering from 1. Example:
        ' FrameCount 8 gives frames 2..5 as Call 1..Call 4. With FrameCount below 6 the result is
        ' an empty string.
        For index = 2 To StackTrace.FrameCount - 3
            stackBuilder.Append("Call " & index - 1 & ControlChars.CrLf & StackTrace.GetFrame(index).ToString)
        Next
        BuildStackTrace = stackBuilder.ToString
    End Function

    'gets the name of the procedure that generated the error
    Private Function GetProcedureName(ByVal StackTrace As StackTrace) As String
        ' Frame 2 is the method that created the derived error object, given one derived
        ' constructor level.
        GetProcedureName = StackTrace.GetFrame(2).GetMethod.Name
    End Function
End Class
