''' <summary>
''' This class contains a number of constant values used 
''' for Windows services control and monitoring.
''' </summary>
Public Class Services
    ' Windows Service Names
    Public Const SERVICE_NAME_MICROSOFT_SQL_SERVER As String = "MSSQLSERVER"
    ''' <summary>
    ''' These are service key names, which differ from the display strings further down.
    ''' SERVICE_NAME_* and SERVICE_DISPLAY_NAME_* constants pair up by their shared suffix.
    ''' </summary>
    Public Const SERVICE_NAME_MICROSOFT_OLAP As String = "MSSQLServerOLAPService"
    Public Const SERVICE_NAME_MICROSOFT_EXCHANGE As String = "MSExchangeIS"
    Public Const SERVICE_NAME_MICROSOFT_EXCHANGE_POP3 As String = "POP3Svc"
    Public Const SERVICE_NAME_MICROSOFT_WEB_SERVER As String = "W3SVC"
    Public Const SERVICE_NAME_MICROSOFT_INDEXING As String = "cisvc"
    Public Const SERVICE_NAME_MICROSOFT_DNS As String = "DNS"
    Public Const SERVICE_NAME_MICROSOFT_FAX As String = "Fax"
    Public Const SERVICE_NAME_MICROSOFT_FIREWALL As String = "Fwsrv"
    Public Const SERVICE_NAME_MICROSOFT_DTC As String = "MSDTC"
    Public Const SERVICE_NAME_MICROSOFT_SAM As String = "SamSs"
    Public Const SERVICE_NAME_MICROSOFT_SPOOLER As String = "Spooler"
    Public Const SERVICE_NAME_MICROSOFT_TAPI As String = "TapiSrv"
    Public Const SERVICE_NAME_MICROSOFT_TERMINAL As String = "TermService"
    Public Const SERVICE_NAME_MICROSOFT_TELNET As String = "TlntSvr"
    Public Const SERVICE_NAME_MICROSOFT_TIME As String = "W32Time"
    Public Const SERVICE_NAME_MICROSOFT_PROXY As String = "W3Proxy"
    Public Const SERVICE_NAME_MICROSOFT_SMART_CARD As String = "SCardSvr"
    Public Const SERVICE_NAME_MICROSOFT_SMTP As String = "SMTPSVC"
    Public Const SERVICE_NAME_GARROTIX_MANAGER_SERVER As String = "GarroTixManagerServer"

    'Windows Service Display Names
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_SQL_SERVER As String = "Microsoft SQL Server"
    ''' <summary>
    ''' SERVICE_DISPLAY_NAME_MICROSOFT_MSDE has no SERVICE_NAME_* partner, and the OLAP pair differs
    ''' in suffix (_OLAP against _OLAP_SERVER). Code that pairs the two lists by name must allow for
    ''' both cases.
    ''' </summary>
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_OLAP_SERVER As String = "Microsoft OLAP Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_MSDE As String = "Microsoft MSDE"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_EXCHANGE As String = "Microsoft Exchange Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_EXCHANGE_POP3 As String = "Microsoft Exchange POP3 Service"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_WEB_SERVER As String = "Microsoft WEB Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_INDEXING As String = "Microsoft Index Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_DNS As String = "Microsoft DNS Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_FAX As String = "Microsoft Fax Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_FIREWALL As String = "Microsoft Firewall Service"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_DTC As String = "Microsoft Distributed Transaction Coordinator"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_SAM As String = "Microsoft Security Account Manager"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_SPOOLER As String = "Microsoft Print Spooler"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_TAPI As String = "Microsoft TAPI Service"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_TERMINAL As String = "Microsoft Terminal Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_TELNET As String = "Microsoft Telnet"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_TIME As String = "Microsoft Time Server"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_PROXY As String = "Microsoft Proxy Service"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_SMART_CARD As String = "Microsoft Smart Card Service"
    Public Const SERVICE_DISPLAY_NAME_MICROSOFT_SMTP As String = "Microsoft SMTP Service"
    Public Const SERVICE_DISPLAY_NAME_GARROTIX_MANAGER_SERVER As String = "GarroTix Manager Server"

    ' SQL Server Service name instance naming
    Public Const SERVICE_NAME_MICROSOFT_SQL_SERVER_INSTANCE As String = "MSSQL"
    ''' <summary>
    ''' A named instance's service name is this prefix, then DEFAULT_SERVICE_INSTANCE_DELIMITER,
    ''' then the instance name, as in "MSSQL$SALES" or "MSOLAP$SALES". The default instance instead
    ''' uses the plain service names above.
    ''' </summary>
    Public Const SERVICE_NAME_MICROSOFT_OLAP_INSTANCE As String = "MSOLAP"

    ' SQL Server and OLAP Service name
    Public Const DEFAULT_SERVICE_INSTANCE_DELIMITER As String = "$"
    ''' <summary>
    ''' "(default)" is a label for the unnamed instance and is never joined to a prefix with "$".
    ''' </summary>
    Public Const DEFAULT_SERVICE_INSTANCE_NAME As String = "(default)"

    ' Database names
    Public Const SERVICES_ACTIVE_DATABASE As String = "ServicesActive"

    ' Windows control codes
    Public Const SERVICE_CONTROL_STOP As Integer = &H1
    ''' <summary>
    ''' Stop through shutdown carry the Windows service control code values 1 to 5.
    ''' SERVICE_CONTROL_START breaks the sequence at 9, so code must not assume the codes are
    ''' contiguous.
    ''' </summary>
    Public Const SERVICE_CONTROL_PAUSE As Integer = &H2
    Public Const SERVICE_CONTROL_CONTINUE As Integer = &H3
    Public Const SERVICE_CONTROL_INTERROGATE As Integer = &H4
    Public Const SERVICE_CONTROL_SHUTDOWN As Integer = &H5
    Public Const SERVICE_CONTROL_START As Integer = &H9

    'Windows Service Status codes
    Public Const SERVICE_STOPPED As Integer = &H1
    ''' <summary>
    ''' These are single states numbered 1 to 7, as in the Windows service status values, not bit
    ''' flags, so they are compared with = rather than And. Several share a number with a control
    ''' code, for example SERVICE_STOPPED and SERVICE_CONTROL_STOP are both 1, so a value's meaning
    ''' depends on which list it came from.
    ''' </summary>
    Public Const SERVICE_START_PENDING As Integer = &H2
    Public Const SERVICE_STOP_PENDING As Integer = &H3
    Public Const SERVICE_RUNNING As Integer = &H4
    Public Const SERVICE_CONTINUE_PENDING As Integer = &H5
    Public Const SERVICE_PAUSE_PENDING As Integer = &H6
    Public Const SERVICE_PAUSED As Integer = &H7

End Class
