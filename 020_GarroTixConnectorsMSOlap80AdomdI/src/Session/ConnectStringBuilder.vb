' Converts connection strings made of semicolon-separated name=value pairs into a Hashtable and
' back, and reads single elements by case-insensitive name. The string constants give element
' names and allowed values. The enums offer typed choices whose first member, Unspecified, is the
' value of any field never assigned. ParseConnectionString is the base step for everything else:
' GetConnectionStringElementValue reparses the whole string on each call, so the pool's
' equivalence test parses each string once for every element it compares.
Namespace Session

#Region " ConnectStringBuilder "
    <System.Serializable()> _
    Public Class ConnectStringBuilder


        ''' <summary>
        ''' Shared defaults for provider, server, credentials, timeouts, sync period and packet
        ''' size; the command timeout is written as 5 * 60 and so evaluates to 300.
        ''' </summary>
        Public Const DEFAULT_OLAP_PROVIDER_NAME As String = "MSOLAP"
        Public Const DEFAULT_OLAP_SERVER_NAME As String = "localhost"
        Public Const DEFAULT_OLAP_DATABASE_NAME As String = ""
        Public Const DEFAULT_OLAP_USER_NAME As String = ""
        Public Const DEFAULT_OLAP_PASSWORD As String = ""
        Public Const DEFAULT_OLAP_ENCRYPTION_PASSWORD As String = ""
        Public Const DEFAULT_OLAP_CONNECTION_TIMEOUT As Integer = 30
        Public Const DEFAULT_OLAP_COMMAND_TIMEOUT As Integer = 5 * 60
        Public Const DEFAULT_OLAP_AUTO_SYNCH_PERIOD As Integer = 1000
        Public Const DEFAULT_OLAP_PACKET_SIZE As Integer = 4096

        ''DECLARED MODULE NAME

        Private Const DECLARED_MODULE_NAME As String = "GarroTix.Services.Olap.Microsoft.v9.ConnectStringBuilder"

        ''AUTHENTICATION TYPE

        Public Const INTEGRATED_SECURITY_BASIC As String = "Basic"
        Public Const INTEGRATED_SECURITY_SSPI As String = "SSPI"

        Public Const SSPI_TYPE_ANONYMOUS_USER As String = "Anonymous User"
        Public Const SSPI_TYPE_KERBEROS As String = "Kerberos"
        Public Const SSPI_TYPE_NEGOTIATE As String = "Negotiate"
        Public Const SSPI_TYPE_NTLM As String = "NTLM"

        ''ADOMD.NET

        Public Const CONNECT_TO_DEFAULT As String = "Default"
        Public Const CONNECT_TO_8 As String = "8.0"
        Public Const CONNECT_TO_9 As String = "9.0"

        ''IMPERSONATION LEVEL

        Public Const IMPERSONATION_LEVEL_ANONYMOUS As String = "Anonymous"
        Public Const IMPERSONATION_LEVEL_IDENTIFY As String = "Identify"
        Public Const IMPERSONATION_LEVEL_DELEGATE As String = "Delegate"
        Public Const IMPERSONATION_LEVEL_IMPERSONATE As String = "Impersonate"

        ''PROTECTION LEVEL

        Public Const PROTECTION_LEVEL_NONE As String = "NONE"
        Public Const PROTECTION_LEVEL_CONNECT As String = "CONNECT"
        Public Const PROTECTION_LEVEL_PKT_INTEGRITY As String = "PKT INTEGRITY"
        Public Const PROTECTION_LEVEL_PKT_PRIVACY As String = "PKT PRIVACY"

        ''SAFETY OPTIONS

        Public Const SAFETY_OPTIONS_DEFAULT As String = "0"
        ''' <summary>
        ''' Safety options are kept as the digit strings "0" to "3", not as numbers, so they can be
        ''' written straight into a connection string value.
        ''' </summary>
        Public Const SAFETY_OPTIONS_UNVERIFIED As String = "1"
        Public Const SAFETY_OPTIONS_VERIFIED As String = "2"
        Public Const SAFETY_OPTIONS_EXCLUDE_UDF As String = "3"

        ''PROTOCOL

        Public Const PROTOCOL_FORMAT_DEFAULT As String = "Default"
        Public Const PROTOCOL_FORMAT_BINARY As String = "Binary"
        Public Const PROTOCOL_FORMAT_XML As String = "XML"


        Public Const CHARACTER_ENCODING_UTF_8 As String = "UTF-8"

        ''OLAP-SPECIFIC CONNECTION STRING ELEMENTS

        Public Const CS_EXTENDED_PROPERTIES As String = "Extended Properties"
        Public Const CS_IMPERSONATION_LEVEL As String = "Impersonation Level"
        Public Const CS_LOCALE_IDENTIFIER As String = "Locale Identifier"
        Public Const CS_MODE As String = "Mode"
        Public Const CS_PROTECTION_LEVEL As String = "ProtectionLevel"

        Public Const CS_APPLICATION_NAME As String = "Application Name"
        Public Const CS_AUTHENTICATED_USER As String = "Authenticated User"
        Public Const CS_AUTO_SYNC_PERIOD As String = "Auto Synch Period"
        Public Const CS_CACHE_MODE As String = "Cache Mode"
        Public Const CS_CACHE_POLICY As String = "Cache Policy"
        Public Const CS_CACHE_RATIO As String = "Cache Ratio"
        Public Const CS_CACHE_RATIO_2 As String = "Cache Ratio2"
        Public Const CS_CHARACTER_ENCODING As String = "Character Encoding"
        Public Const CS_COMPARE_CASE_NON_SENSITIVE_STRING_FLAGS As String = "CompareCaseNonSensitiveStringFlags"
        Public Const CS_COMPARE_CASE_SENSITIVE_STRING_FLAGS As String = "CompareCaseSensitiveStringFlags"
        Public Const CS_COMPRESSION_LEVEL As String = "Compression Level"
        Public Const CS_CONNECT_TO As String = "ConnectTo"
        Public Const CS_CREATECUBE As String = "CREATECUBE"
        Public Const CS_CUBE As String = "Cube"
        Public Const CS_DATA_SOURCE_INFO As String = "DataSourceInfo"
        Public Const CS_DEBUG_MODE As String = "Debug Mode"
        Public Const CS_DEFAULT_GUID_DIALECT As String = "Default GUID Dialect"
        Public Const CS_DEFAULT_ISOLATION_MODE As String = "Default Isolation Mode"
        Public Const CS_DEFAULT_MDX_VISUAL_MODE As String = "Default MDX Visual Mode"
        Public Const CS_DYNAMIC_DEBUG_LIMIT As String = "Dynamic Debug Limit"
        Public Const CS_EFFECTIVE_USER_NAME As String = "EffectiveUserName"
        Public Const CS_ENCRYPTION_PASSWORD As String = "Encryption Password"
        Public Const CS_ERROR_MESSAGE_MODE As String = "Error Message Mode"
        Public Const CS_INSERTINTO As String = "INSERTINTO"
        Public Const CS_MDX_COMPATIBILITY As String = "MDX Compatibility"
        Public Const CS_MDX_MISSING_MEMBER_MODE As String = "MDX Missing Member Mode"
        Public Const CS_MDX_UNIQUE_NAME_STYLE As String = "MDX Unique Name Style"
        Public Const CS_MINING_LOCATION As String = "Mining Location"
        Public Const CS_NON_EMPTY_TRESHOLD As String = "Non Empty Treshold"
        Public Const CS_PACKET_SIZE As String = "Packet Size"
        Public Const CS_PROTOCOL_FORMAT As String = "Protocol Format"
        Public Const CS_REAL_TIME_OLAP As String = "Real Time Olap"
        Public Const CS_RESTRICTED_CLIENT As String = "Restricted Client"
        Public Const CS_ROLES As String = "Roles"
        Public Const CS_SAFETY_OPTIONS As String = "SafetyOptions"
        Public Const CS_SECURED_CELL_VALUE As String = "Secured Cell Value"
        Public Const CS_SHOW_HIDDEN_CUBES As String = "Show Hidden Cubes"
        Public Const CS_SOURCE_DSN As String = "SOURCE_DSN"
        Public Const CS_SOURCE_DSN_SUFFIX As String = "SOURCE_DSN_SUFFIX"
        Public Const CS_SQL_COMPATIBILITY As String = "Sql Compatibility"
        Public Const CS_SQL_QUERY_MODE As String = "Sql Query Mode"
        Public Const CS_SSPI As String = "SSPI"
        Public Const CS_TIMEOUT As String = "Timeout"
        Public Const CS_TRANSPORT_COMPRESSION As String = "Transport Compression"
        Public Const CS_USE_FORMULA_CACHE As String = "Use Formula Cache"
        Public Const CS_USE_EXISTING_FILE As String = "USEEXISTINGFILE"
        Public Const CS_WORKSTATION_ID As String = "Workstation ID"

        Public Const CS_USE_ENCRYPTION_FOR_DATA As String = "Use Encryption for Data"
        Public Const CS_CONNECT_TIMEOUT As String = "Connection Timeout"
        Public Const CS_FILE_NAME As String = "File Name"
        Public Const CS_POOL_OLEDB_SERVICES As String = "OLE DB Services"

        Public Const CS_CACHE_AUTHENTICATION As String = "Cache Authentication"
        Public Const CS_ENCRYPT_PASSWORD As String = "Encrypt Password"
        Public Const CS_INTEGRATED_SECURITY As String = "Integrated Security"
        Public Const CS_MASK_PASSWORD As String = "Mask Password"
        Public Const CS_PASSWORD As String = "Password"
        Public Const CS_PERSIST_ENCRYPTED As String = "Persist Encrypted"
        Public Const CS_PERSIST_SECURITY_INFO As String = "Persist Security Info"
        Public Const CS_USER_NAME As String = "User ID"

        ''' <summary>
        ''' Provider and Data Source, together with User ID, Password and Integrated Security above,
        ''' are the element names IsEquivalentConnection always compares when matching pooled
        ''' connections; Initial Catalog and Locale Identifier are compared only when the request
        ''' sets them.
        ''' </summary>
        Public Const CS_DATA_SOURCE As String = "Data Source"
        Public Const CS_INITIAL_CATALOG As String = "Initial Catalog"
        Public Const CS_LOCATION As String = "Location"
        Public Const CS_PROVIDER_NAME As String = "Provider"

        ''' <summary>
        ''' Each enum here starts with Unspecified, which VB numbers 0, so a variable of these types
        ''' that was never set reads Unspecified rather than a real option.
        ''' </summary>
        Public Enum ImpersonationLevelEnum
            Unspecified
            Anonymous
            Identify
            Impersonate
            ''' <summary>
            ''' The brackets let the keyword Delegate be used as a member name; code still refers to
            ''' it as ImpersonationLevelEnum.Delegate.
            ''' </summary>
            [Delegate]
        End Enum

        Public Enum ProtectionLevelEnum
            Unspecified
            None
            Connect
            PacketIntegrity
            PacketPrivacy
        End Enum


        Public Enum IntegratedSecurityEnum
            Unspecified
            Basic
            SSPI
        End Enum

        Public Enum SSPITypeEnum
            Unspecified
            Negotiate
            Kerberos
            NTLM
            AnonymousUser
        End Enum

        Public Enum ConnectionLevelEnum
            Unspecified
            InProcessXMLA
            XMLA
            Automatic
        End Enum


        Public Enum SafetyOptionsEnum
            Unspecified
            ''' <summary>
            ''' Bracketed for the same reason: Default is a VB keyword.
            ''' </summary>
            [Default]
            UnVerified
            Verified
            ExcludeUDF
        End Enum

        Public Enum ProtocolFormatEnum
            Unspecified
            [Default]
            FormatBinary
            FormatXML
        End Enum

        ' ********************************************************
        ' NAME	:   ParseConnectionString
        ' PURPOSE	:   Parses a connection string into a table of element names and values
        ' IN	:   ConnectionString - A string with valid connection string parameters
        ' OUT	:   Hashtable
        ' ********************************************************
        Public Shared Function ParseConnectionString(Optional ByVal ConnectionString As String = "") As Hashtable
            Dim TempArray() As String

            ' The result is returned through the function name, so an empty or Nothing input (Len
            ' gives 0 for both) yields this empty Hashtable.
            ParseConnectionString = New Hashtable

            If Len(ConnectionString) > 0 Then
                ' Splits on every semicolon and treats quotes as ordinary characters, so a value
                ' containing ';' is cut at that point; empty pieces from a trailing ';' are
                ' dropped below because they contain no '='.
                TempArray = Split(ConnectionString, ";")

                For i As Integer = 0 To TempArray.Length - 1

                    Dim n As Integer = TempArray(i).IndexOf("=")

                    ' n > 0 requires at least one character before the first '=', so a piece such
                    ' as "=x" or a bare "Timeout" is skipped; only the first '=' splits, so
                    ' "Password=a=b" gives key "Password" and value "a=b".
                    If n > 0 Then
                        Dim key As String = TempArray(i).Substring(0, n).Trim()
                        Dim value As String = TempArray(i).Substring(n + 1).Trim()

                        ' Hashtable keys compare case-sensitively: a key repeated with the same
                        ' spelling keeps its first value, while "Data Source" and "data source"
                        ' are both kept as separate entries.
                        If Not ParseConnectionString.ContainsKey(key) Then
                            ParseConnectionString.Add(key, value)
                        End If
                    End If
                Next i

            End If

        End Function

        ''' <summary>
        ''' Writes each entry as key=value followed by ';', in Hashtable enumeration order, which
        ''' need not match the order the pairs were parsed or added; an empty table gives an empty
        ''' string.
        ''' </summary>
        Public Shared Function BuildConnectionStringFromHashTable(ByVal ConnectionParameters As Hashtable) As String
            Dim Temp As String = ""
            Dim Parameters As New DictionaryEntry

            For Each Parameters In ConnectionParameters
                Temp = Temp & Parameters.Key.ToString & "=" & Parameters.Value.ToString & ";"
            Next

            Return Temp
        End Function


        ''' <summary>
        ''' Parses the whole string on every call and compares names after ToUpper, so "data source"
        ''' finds "Data Source". A missing element and an element with an empty value both return an
        ''' empty string, so callers cannot tell them apart.
        ''' </summary>
        Public Shared Function GetConnectionStringElementValue(ByVal ConnectionString As String, ByVal ElementName As String) As String
            Dim mvarHashtable As Hashtable = ParseConnectionString(ConnectionString)
            Dim Parameters As New DictionaryEntry

            For Each Parameters In mvarHashtable
                ' If the parser kept two keys that differ only in case, the value returned is
                ' whichever comes first in Hashtable order.
                If Parameters.Key.ToString.ToUpper = ElementName.ToUpper Then
                    Return Parameters.Value.ToString
                End If
            Next

            Return ""
        End Function


    End Class
#End Region

End Namespace
