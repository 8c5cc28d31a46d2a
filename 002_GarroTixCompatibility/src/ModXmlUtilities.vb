Option Strict Off
Option Explicit On

''' <summary>
''' Stateless conversion helpers. Every parser here reads the current culture's separators or date
''' pattern, so results depend on the thread culture at call time.
''' </summary>
Module modXmlUtilities

    'XML_ENCODING alias
    Public Const XML_ENCODING_UTF8 As String = "UTF-8"
    Public Const XML_ENCODING_UTF16 As String = "UTF-16"
    Public Const XML_ENCODING_WINDOWS_1250 As String = "Windows-1250"
    Public Const XML_ENCODING_WINDOWS_1252 As String = "Windows-1252"
    Public Const XML_ENCODING_ISO_10646_UCS_2 As String = "ISO-10646-UCS-2"
    Public Const XML_ENCODING_ISO_10646_UCS_4 As String = "ISO-10646-UCS-4"
    Public Const XML_ENCODING_ISO_8859_1 As String = "ISO-8859-1"
    Public Const XML_ENCODING_ISO_8859_2 As String = "ISO-8859-2"
    Public Const XML_ENCODING_ISO_8859_3 As String = "ISO-8859-3"
    Public Const XML_ENCODING_ISO_8859_4 As String = "ISO-8859-4"
    Public Const XML_ENCODING_ISO_8859_5 As String = "ISO-8859-5"
    Public Const XML_ENCODING_ISO_8859_6 As String = "ISO-8859-6"
    Public Const XML_ENCODING_ISO_8859_7 As String = "ISO-8859-7"
    Public Const XML_ENCODING_ISO_8859_8 As String = "ISO-8859-8"
    Public Const XML_ENCODING_ISO_8859_9 As String = "ISO-8859-9"
    Public Const XML_ENCODING_JIS_X_0208_1997_ISO_JP As String = "ISO-2022-JP"
    Public Const XML_ENCODING_JIS_X_0208_1997_SHIFT_JIS As String = "Shift_JIS"
    Public Const XML_ENCODING_JIS_X_0208_1997_EUC_JP As String = "EUC-JP"

    'Default XML encoding type
    Public Const XML_ENCODING_DEFAULT As String = "ISO-8859-2"

    'XML version alias
    Public Const XML_VERSION_DEFAULT As String = "1.0"

    'XML global datatypes
    Public Const XML_DATATYPE_STRING As String = "string"           'default datatype
    Public Const XML_DATATYPE_CHAR As String = "char"
    Public Const XML_DATATYPE_INTEGER As String = "int"
    Public Const XML_DATATYPE_FLOAT As String = "float"
    Public Const XML_DATATYPE_NUMBER As String = "number"
    Public Const XML_DATATYPE_CURRENCY As String = "fixed.14.4"
    Public Const XML_DATATYPE_DATE As String = "date"
    Public Const XML_DATATYPE_DATE_TZ As String = "date.tz"
    Public Const XML_DATATYPE_TIME As String = "time"
    Public Const XML_DATATYPE_TIME_TZ As String = "time.tz"
    Public Const XML_DATATYPE_DATETIME As String = "dateTime"
    Public Const XML_DATATYPE_DATETIME_TZ As String = "dateTime.tz"
    Public Const XML_DATATYPE_BOOLEAN As String = "boolean"
    Public Const XML_DATATYPE_BIN_BASE64 As String = "bin.base64"
    Public Const XML_DATATYPE_BIN_HEX As String = "bin.hex"
    Public Const XML_DATATYPE_URI As String = "uri"
    Public Const XML_DATATYPE_UUID As String = "uuid"
    Public Const XML_DATATYPE_ID As String = "id"
    Public Const XML_DATATYPE_IDREF As String = "idref"
    Public Const XML_DATATYPE_IDREFS As String = "idrefs"
    Public Const XML_DATATYPE_NAME_TOKEN As String = "nmtoken"
    Public Const XML_DATATYPE_NAME_TOKENS As String = "nmtokens"
    Public Const XML_DATATYPE_ENUMERATION As String = "enumeration"
    Public Const XML_DATATYPE_COLLECTION As String = "collection"

    'The default XML datatype (in this case used to conform to XSD)
    Public Const XML_DATATYPE_DEFAULT As String = "string"

    Public Const CHARACTER_LEFT_BRACKET As String = "<"
    Public Const CHARACTER_RIGHT_BRACKET As String = ">"
    Public Const CHARACTER_AMPERSAND As String = "&"
    Public Const CHARACTER_FORWARD_SLASH As String = "/"
    Public Const CHARACTER_BACK_SLASH As String = "\"

    'XML global flags (used to produce XML from XML)
    Public Const XML_LEFT_BRACKET As String = "&lt;"
    Public Const XML_RIGHT_BRACKET As String = "&gt;"
    Public Const XML_AMPERSAND As String = "&amp;"
    Public Const XML_SINGLE_QUOTE As String = "&apos;"
    Public Const XML_DOUBLE_QUOTE As String = "&quot;"
    Public Const XML_START_OPEN As String = "<"
    Public Const XML_START_CLOSE As String = ">"
    Public Const XML_END_OPEN As String = "</"
    Public Const XML_END_CLOSE As String = ">"

    'XML global flags (used to produce XML header tags)
    Public Const TAG_XML_HEADER As String = "<?xml version='@XML_VERSION_TOKEN'  encoding='@XML_ENCODING_TOKEN' standalone='yes' ?>"
    Public Const TAG_XML_STYLESHEET_HEADER As String = "<?xml-stylesheet type='text/xsl' href='@HREF_TOKEN' ?>"
    Public Const TAG_XML_CASCADING_STYLESHEET_HEADER As String = "<?xml-stylesheet type='text/css' href='@HREF_TOKEN' ?>"

    'XML global flags (used to produce CDATA tags)
    Public Const TAG_CDATA_START As String = "<![CDATA["
    Public Const TAG_CDATA_END As String = "]]>"

    'Convert VB boolean into XML boolean value
    Public Function Boolean2Xml(ByVal AnyBoolean As Boolean) As String
        On Error Resume Next

        ' Booleans are written as 1 or 0, matching Xml2Boolean.
        If (AnyBoolean = True) Then
            Boolean2Xml = "1"
        Else
            Boolean2Xml = "0"
        End If

        On Error GoTo 0
    End Function

    'Convert VB date into XML date value
    Public Function Date2Xml(ByVal AnyDate As Date, Optional ByRef IncludeTimeZone As Boolean = False, Optional ByRef TimeZoneShift As Integer = 0) As String

        ' Preset so that an error jumping to PROC_ERR returns an empty string.
        Date2Xml = ""
        On Error GoTo PROC_ERR

        'Get day of month
        Dim X_Day As Integer = DateAndTime.Day(AnyDate)
        Dim XDayOfMonth, XMonthOfYear, XTimeZone As String
        ' Day and month are zero-padded to two digits, so 7 becomes 07, while the year is written
        ' with no padding at all.
        If X_Day >= 10 Then
            XDayOfMonth = CStr(X_Day)
        Else
            XDayOfMonth = "0" & CStr(X_Day)
        End If

        'Get month of year
        Dim X_Month As Integer = DateAndTime.Month(AnyDate)
        If X_Month >= 10 Then
            XMonthOfYear = CStr(X_Month)
        Else
            XMonthOfYear = "0" & CStr(X_Month)
        End If

        'Convert regional date into XML date
        Dim X_Year As Integer = DateAndTime.Year(AnyDate)
        Dim XYear As String = CStr(X_Year)
        Dim XMLDate As String = XYear & "-" & XMonthOfYear & "-" & XDayOfMonth
        If IncludeTimeZone = True Then
            ' Shifts from 10 to 23 are written as given; any other value gets a leading 0, so 5
            ' becomes 05:00 and 0 becomes 00:00.
            If TimeZoneShift >= 10 And TimeZoneShift <= 23 Then
                XTimeZone = CStr(TimeZoneShift) & ":00"
            Else
                XTimeZone = "0" & CStr(TimeZoneShift) & ":00"
            End If
            ' The shift is always written after a minus sign, whatever its value.
            XMLDate = XMLDate & "-" & XTimeZone
        End If
        Return XMLDate

PROC_ERR:
        On Error GoTo 0

    End Function

    ''' <summary>
    ''' The result is the Date2Xml text, a T, then the Time2Xml text, with only the time half
    ''' getting the time zone arguments.
    ''' </summary>
    Public Function DateTime2Xml(ByVal AnyDate As Date, Optional ByRef IncludeTimeZone As Boolean = False, Optional ByRef TimeZoneShift As Integer = 0) As String
        Dim XmlDate As String = Date2Xml(AnyDate, False, TimeZoneShift)
        Dim XmlTime As String = Time2Xml(AnyDate, IncludeTimeZone, TimeZoneShift)
        DateTime2Xml = XmlDate & "T" & XmlTime
    End Function

    'PatternName: Return normal HTML string (native) into XML HTML string
    Public Function DenormalizeHtml(ByVal InputString As String) As String
        'Return value
        Dim rv As String = InputString

        'Replace tokens (+) with single space
        rv = Replace(rv, "+", " ", 1, -1, CompareMethod.Binary)

        'Return value
        DenormalizeHtml = rv

    End Function

    'Get XML datatype from vb variable value
    Public Function GetXMLDatatype(ByVal XmlValue As Object) As String
        On Error Resume Next

        ' The first matching Case wins, so an Object returns bin.hex and a Decimal returns
        ' fixed.14.4 even though both values are listed again further down.
        Select Case VarType(XmlValue)
            Case VariantType.Empty, VariantType.Null
                'Use default datatype (string)
                Return XML_DATATYPE_STRING
            Case VariantType.Object
                Return XML_DATATYPE_BIN_HEX
            Case VariantType.Array, VariantType.UserDefinedType, VariantType.Error, VariantType.Object
                'Use default datatype (string)
                Return XML_DATATYPE_STRING
            Case VariantType.Byte
                Return XML_DATATYPE_INTEGER
            ' A Byte() reports Array Or Byte as one combined value, so it matches here and not the
            ' plain Array case above, and is typed bin.base64.
            Case VariantType.Array Or VariantType.Byte
                Return XML_DATATYPE_BIN_BASE64
            Case VariantType.Boolean
                Return XML_DATATYPE_BOOLEAN
            Case VariantType.Date
                Return XML_DATATYPE_DATETIME
            Case VariantType.Decimal
                Return XML_DATATYPE_CURRENCY
            Case VariantType.Short, VariantType.Integer
                Return XML_DATATYPE_INTEGER
            Case VariantType.Single, VariantType.Decimal, VariantType.Double
                Return XML_DATATYPE_NUMBER
            Case VariantType.String
                Return XML_DATATYPE_STRING
            ' Any type not listed gets an empty string, not the default string datatype.
            Case Else
                Return ""
        End Select

        On Error GoTo 0

    End Function

    'Get used XML document encoding type
    Public Function GetXmlEncodingType(ByVal XMLDocument As String) As String
        On Error Resume Next

        Dim p1 As Integer
        ' The search ignores case, so Encoding= is found as well.
        p1 = InStr(1, XMLDocument, "encoding=", CompareMethod.Text)
        If p1 > 0 Then
            ' The value runs from just after encoding= up to the next standalone=, or up to ?> when
            ' no standalone= follows. For the header
            ' PrepareXmlHeader builds, the slice is 'UTF-8' plus a space, which becomes UTF-8 once
            ' the quotes are stripped and the text trimmed.
            Dim p2 As Integer = InStr(p1 + Len("encoding=") + 1, XMLDocument, "standalone=", CompareMethod.Text)
            If p2 = 0 Then p2 = InStr(p1 + Len("encoding=") + 1, XMLDocument, "?>", CompareMethod.Text)
            Dim tempstr As String = Mid(XMLDocument, p1 + Len("encoding="), p2 - p1 - Len("encoding="))
            ' Only single quotes are stripped, matching the quoting this module writes; a value in
            ' double quotes keeps its quotes.
            tempstr = Replace(tempstr, "'", "", 1, -1, CompareMethod.Binary)
            tempstr = Trim(tempstr)
            GetXmlEncodingType = tempstr
        Else
            ' A document with no encoding= anywhere reports the module default, ISO-8859-2.
            GetXmlEncodingType = XML_ENCODING_DEFAULT
        End If

        On Error GoTo 0

    End Function

    'Convert VB number into XML number value
    Public Function Number2Xml(ByVal InputNumber As Double) As String
        On Error Resume Next

        'Georgian decimal separator is a . (dot)
        'Georgian thousand separator is a , (comma)

        'remove .(dot) as the decimal separator (<- used as a thousand separator - compatibility error) from the number
        'insert , (comma) as the thousand separator (<- used as a decimal separator - compatibility error) in the number
        'replace the | (mark) with a . (dot) to signify it as the georgian decimal separator

        Dim DecimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator

        Dim tNumber As String

        'Convert regional number into XML number
        If DecimalSeparator = "." And GroupSeparator = "," Then
            'Default XML numeric format
            Number2Xml = CStr(InputNumber)
        Else
            tNumber = CStr(InputNumber)
            ' The "|" placeholder keeps the decimal separator apart while group separators are
            ' rewritten, so the two replacements cannot collide. With decimal "," and group ".",
            ' CStr gives 1234,5, which becomes 1234|5 and then 1234.5.
            Number2Xml = Replace(tNumber, DecimalSeparator, "|", 1, -1, CompareMethod.Binary)
            Number2Xml = Replace(Number2Xml, GroupSeparator, ",", 1, -1, CompareMethod.Binary)
            Number2Xml = Replace(Number2Xml, "|", ".", 1, -1, CompareMethod.Binary)
        End If

        On Error GoTo 0

    End Function

    'Prepare XML css header
    Public Function PrepareXmlCSSHeader(ByVal XmlCascadingStylesheet As String) As String
        On Error Resume Next

        ' The href is inserted exactly as given, without String2Xml escaping.
        Dim tTagHeader As String = Replace(TAG_XML_CASCADING_STYLESHEET_HEADER, "@HREF_TOKEN", XmlCascadingStylesheet, 1, -1, CompareMethod.Binary)

        PrepareXmlCSSHeader = tTagHeader
        On Error GoTo 0

    End Function

    'Prepare XML header
    Public Function PrepareXmlHeader(ByVal XmlVersion As String, ByVal XMLEncoding As String) As String
        On Error Resume Next

        Dim tTagHeader As String = TAG_XML_HEADER
        ' Version and encoding are inserted exactly as given, without escaping.
        tTagHeader = Replace(tTagHeader, "@XML_VERSION_TOKEN", XmlVersion, 1, -1, CompareMethod.Binary)
        tTagHeader = Replace(tTagHeader, "@XML_ENCODING_TOKEN", XMLEncoding, 1, -1, CompareMethod.Binary)

        PrepareXmlHeader = tTagHeader
        On Error GoTo 0

    End Function

    'Set tabs in XML document
    Public Function SetXmlTabs(ByVal XMLString As String) As String
        On Error Resume Next

        Dim i As Integer
        Dim tabVal() As String
        Dim tabLevel As Integer
        tabVal = Split(XMLString, vbCrLf)
        Dim isStartTag As Boolean = False
        Dim isEndTag As Boolean = False
        tabLevel = 0
        ' The first line, usually the XML header, is never indented. Only CRLF splits lines, so
        ' text with bare LF is a single line and comes back unchanged.
        For i = LBound(tabVal) + 1 To UBound(tabVal)
            ' A line starting with </ counts as a closing line. A closing line right after an
            ' opening line keeps that line's depth, and an opening line right after a closing line
            ' keeps that depth too; only two opening lines or two closing lines in a row change
            ' the level.
            If Left(tabVal(i), 2) = XML_END_OPEN Then
                If Not isStartTag Then
                    tabLevel = tabLevel - 1
                End If
                isStartTag = False
                isEndTag = True
            Else
                If Not isEndTag Then
                    tabLevel = tabLevel + 1
                End If
                isStartTag = True
                isEndTag = False
            End If
            ' Each level adds four spaces, so level 2 prefixes eight spaces.
            tabVal(i) = New String(" "c, 4 * tabLevel) & tabVal(i)
        Next i
        SetXmlTabs = Join(tabVal, vbCrLf)

        On Error GoTo 0

    End Function

    'Convert string into XML string
    Public Function String2Xml(ByVal InputString As String) As String
        'Return value
        Dim rv As String = InputString

        'Format XML string
        rv = Replace(rv, CHARACTER_AMPERSAND, XML_AMPERSAND, 1, -1, CompareMethod.Binary)
        ' Ampersands were escaped just above, before this line, so the & inside the entities added
        ' here is not escaped a second time.
        rv = Replace(rv, CHARACTER_LEFT_BRACKET, XML_LEFT_BRACKET, 1, -1, CompareMethod.Binary)
        rv = Replace(rv, CHARACTER_RIGHT_BRACKET, XML_RIGHT_BRACKET, 1, -1, CompareMethod.Binary)
        rv = Replace(rv, "'", XML_SINGLE_QUOTE, 1, -1, CompareMethod.Binary)
        rv = Replace(rv, Chr(34), XML_DOUBLE_QUOTE, 1, -1, CompareMethod.Binary)

        'Return value
        String2Xml = rv

    End Function

    'Convert VB time into XML time format
    Public Function Time2Xml(ByVal AnyTime As Date, Optional ByRef IncludeTimeZone As Boolean = False, Optional ByRef TimeZoneShift As Integer = 0) As String

        ' Preset so that an error jumping to PROC_ERR returns an empty string.
        Time2Xml = ""
        On Error GoTo PROC_ERR

        'Get seconds
        Dim X_Second As Integer = DateAndTime.Second(AnyTime)
        Dim XSeconds As String
        If X_Second >= 10 Then
            XSeconds = CStr(X_Second)
        Else
            XSeconds = "0" & CStr(X_Second)
        End If

        'Get minutes
        Dim X_Minute As Integer = DateAndTime.Minute(AnyTime)
        Dim XMinutes As String
        If X_Minute >= 10 Then
            XMinutes = CStr(X_Minute)
        Else
            XMinutes = "0" & CStr(X_Minute)
        End If

        'Convert regional time into XML time
        Dim X_Hour As Integer = DateAndTime.Hour(AnyTime)
        ' The hour is not padded, so 7 hours, 5 minutes and 9 seconds gives 7:05:09, while minutes
        ' and seconds always have two digits.
        Dim XHour As String = CStr(X_Hour)
        Dim XTimeZone As String
        Dim XMLTime As String = XHour & ":" & XMinutes & ":" & XSeconds
        If IncludeTimeZone = True Then
            If TimeZoneShift >= 10 And TimeZoneShift <= 23 Then
                XTimeZone = CStr(TimeZoneShift) & ":00"
            Else
                XTimeZone = "0" & CStr(TimeZoneShift) & ":00"
            End If
            XMLTime = XMLTime & "-" & XTimeZone
        End If
        Return XMLTime

PROC_ERR:
        On Error GoTo 0

    End Function

    'Convert GUID into XML GUID
    Public Function Guid2Xml(ByVal GUID As String) As String
        On Error Resume Next

        'GUID{0000002D-0000-0000-9281-91ABCA6D4CC0}
        'Convert regional uuid into XML uuid
        Dim XUUID As String = GUID
        ' Only the braces are removed; the hex digits and hyphens are passed through as given.
        XUUID = Replace(XUUID, "{", "", 1, -1, CompareMethod.Binary)
        XUUID = Replace(XUUID, "}", "", 1, -1, CompareMethod.Binary)
        'Regional value
        Guid2Xml = XUUID

        On Error GoTo 0

    End Function

    'PatternName: Return XML HTML string into normal HTML string (native)
    Public Function NormalizeHtml(ByVal InputString As String) As String
        'Return value
        Dim rv As String = InputString

        'Replace single spaces with tokens (+)
        rv = Replace(rv, " ", "+", 1, -1, CompareMethod.Binary)

        'Return value
        NormalizeHtml = rv

    End Function

    'Convert XML boolean into VB boolean value
    Public Function Xml2Boolean(ByVal XMLString As String) As Boolean
        On Error Resume Next

        ' Only the exact text 1 reads as True; true, TRUE, empty text and anything else read as
        ' False.
        If XMLString = "1" Then
            Xml2Boolean = True
        Else
            Xml2Boolean = False
        End If

        On Error GoTo 0
    End Function

    'Convert XML currency string into VB currency value
    Public Function Xml2Currency(ByVal XMLString As String) As Decimal
        On Error Resume Next

        'Georgian decimal separator is a . (dot)
        'Georgian thousand separator is a , (comma)

        'remove .(dot) as the decimal separator (<- used as a thousand separator - compatibility error) from the number
        'insert , (comma) as the thousand separator (<- used as a decimal separator - compatibility error) in the number
        'replace the | (mark) with a . (dot) to signify it as the georgian decimal separator

        'Convert XML number into regional number
        Dim DecimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator

        Dim tNumber, tValue As String
        If DecimalSeparator <> "." Or GroupSeparator <> "," Then
            tNumber = XMLString
            tValue = Replace(tNumber, ",", "|", 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, ".", DecimalSeparator, 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, "|", GroupSeparator, 1, -1, CompareMethod.Binary)
        Else
            tValue = XMLString
        End If
        ' CDec parses with the current culture; unparsable input returns 0 under On Error Resume
        ' Next.
        Xml2Currency = CDec(tValue)

        On Error GoTo 0

    End Function

    'Convert XML date into VB date value
    Public Function Xml2Date(ByVal XMLString As String) As Date

        On Error GoTo PROC_ERR

        Dim p1, p2 As Integer
        Dim tDate, tYear, tMonth, tDay, tTime, tHour, tMinute, tSecond, tTimeZone As String
        Dim RegionalPattern, RegionalDate As String

        'check if XML time data is appended
        p1 = InStr(1, XMLString, "T", CompareMethod.Text)
        If p1 > 0 Then
            tDate = Left(XMLString, p1 - 1)
            tTime = Mid(XMLString, p1 + 1)

            'calc year
            p2 = InStr(1, tDate, "-", CompareMethod.Text)
            tYear = Left(tDate, p2 - 1)
            tDate = Mid(tDate, p2 + 1)

            'calc month
            p2 = InStr(1, tDate, "-", CompareMethod.Text)
            tMonth = Left(tDate, p2 - 1)
            tDate = Mid(tDate, p2 + 1)

            tDay = tDate

            'calc hours
            p2 = InStr(1, tTime, ":", CompareMethod.Text)
            tHour = Left(tTime, p2 - 1)
            tTime = Mid(tTime, p2 + 1)

            'calc minutes
            p2 = InStr(1, tTime, ":", CompareMethod.Text)
            tMinute = Left(tTime, p2 - 1)
            tTime = Mid(tTime, p2 + 1)

            'check for timezone
            p2 = InStr(1, tTime, "-", CompareMethod.Text)
            If p2 > 0 Then
                tSecond = Left(tTime, p2 - 1)
                tTime = Mid(tTime, p2 + 1)
                tTimeZone = tTime
            Else
                tSecond = tTime
            End If

            tTime = tHour & ":" & tMinute & ":" & tSecond
        Else
            tDate = XMLString

            'calc year
            p2 = InStr(1, tDate, "-", CompareMethod.Text)
            tYear = Left(tDate, p2 - 1)
            tDate = Mid(tDate, p2 + 1)

            'calc month
            p2 = InStr(1, tDate, "-", CompareMethod.Text)
            tMonth = Left(tDate, p2 - 1)
            tDate = Mid(tDate, p2 + 1)

            'calc day
            p2 = InStr(1, tDate, "-", CompareMethod.Text)

            'Check if field contains timezone
            If p2 > 0 Then
                tDay = Left(tDate, p2 - 1)
                tDate = Mid(tDate, p2 + 1)
                tTimeZone = tDate
            Else
                tDay = tDate
            End If

            tTime = ""
        End If

        RegionalPattern = System.Globalization.DateTimeFormatInfo.CurrentInfo.ShortDatePattern

        'rebuild the regional date
        RegionalDate = RegionalPattern

        ' The longer token is replaced before the shorter one, so YYYY is not first broken up by
        ' YY; the same holds for MM before M and DD before D. Replace ignores case
        ' here, so lowercase tokens are filled in as well.
        RegionalDate = Replace(RegionalDate, "YYYY", tYear, 1, -1, CompareMethod.Text)
        RegionalDate = Replace(RegionalDate, "YY", tYear, 1, -1, CompareMethod.Text)

        RegionalDate = Replace(RegionalDate, "MM", tMonth, 1, -1, CompareMethod.Text)
        RegionalDate = Replace(RegionalDate, "M", tMonth, 1, -1, CompareMethod.Text)

        RegionalDate = Replace(RegionalDate, "DD", tDay, 1, -1, CompareMethod.Text)
        RegionalDate = Replace(RegionalDate, "D", tDay, 1, -1, CompareMethod.Text)

        RegionalDate = Trim(RegionalDate & " " & tTime)

        ' CDate parses with the current culture. Any failure, including a missing separator that
        ' makes Left get a negative length, jumps to PROC_ERR and returns the default Date value.
        Return CDate(RegionalDate)

PROC_ERR:
        On Error GoTo 0

    End Function

    'Convert XML number string into VB number value
    Public Function Xml2Double(ByVal XMLString As String) As Double
        On Error Resume Next

        'Georgian decimal separator is a . (dot)
        'Georgian thousand separator is a , (comma)

        'remove .(dot) as the decimal separator (<- used as a thousand separator - compatibility error) from the number
        'insert , (comma) as the thousand separator (<- used as a decimal separator - compatibility error) in the number
        'replace the | (mark) with a . (dot) to signify it as the georgian decimal separator

        'Convert XML number into regional number
        Dim DecimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        Dim tNumber, tValue As String

        ' The string is rewritten only when the current culture differs from "." and ",", because
        ' CDbl below parses with the current culture.
        If DecimalSeparator <> "." Or GroupSeparator <> "," Then
            tNumber = XMLString
            tValue = Replace(tNumber, ",", "|", 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, ".", DecimalSeparator, 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, "|", GroupSeparator, 1, -1, CompareMethod.Binary)
        Else
            tValue = XMLString
        End If
        ' Under On Error Resume Next a string that cannot be parsed leaves the result at 0, so 0
        ' is also what bad input returns.
        Xml2Double = CDbl(tValue)

        On Error GoTo 0

    End Function

    'Convert XML uuid string into VB GUID string
    Public Function Xml2Guid(ByVal XMLString As String) As String
        On Error Resume Next

        ' Braces are added with no check, so the input is expected without them, the form Guid2Xml
        ' produces.
        Dim tGuid As String = "{" & XMLString & "}"
        Xml2Guid = tGuid

        On Error GoTo 0

    End Function

    'Convert XML integer string into VB integer value
    Public Function Xml2Integer(ByVal XMLString As String) As Short
        On Error Resume Next

        'Georgian decimal separator is a . (dot)
        'Georgian thousand separator is a , (comma)

        'remove .(dot) as the decimal separator (<- used as a thousand separator - compatibility error) from the number
        'insert , (comma) as the thousand separator (<- used as a decimal separator - compatibility error) in the number
        'replace the | (mark) with a . (dot) to signify it as the georgian decimal separator

        'Convert XML number into regional number
        Dim DecimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator
        Dim tNumber, tValue As String


        If DecimalSeparator <> "." Or GroupSeparator <> "," Then
            tNumber = XMLString
            tValue = Replace(tNumber, ",", "|", 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, ".", DecimalSeparator, 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, "|", GroupSeparator, 1, -1, CompareMethod.Binary)
        Else
            tValue = XMLString
        End If
        ' CShort accepts only -32768 to 32767 and rounds a fraction to the nearest even number, so
        ' 2.5 gives 2; anything out of range or unparsable returns 0.
        Xml2Integer = CShort(tValue)

        On Error GoTo 0

    End Function

    'Convert XML integer string into VB long value
    Public Function Xml2Long(ByVal XMLString As String) As Integer
        On Error Resume Next

        'Georgian decimal separator is a . (dot)
        'Georgian thousand separator is a , (comma)

        'remove .(dot) as the decimal separator (<- used as a thousand separator - compatibility error) from the number
        'insert , (comma) as the thousand separator (<- used as a decimal separator - compatibility error) in the number
        'replace the | (mark) with a . (dot) to signify it as the georgian decimal separator

        'Convert XML number into regional number
        Dim DecimalSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberDecimalSeparator
        Dim GroupSeparator As String = System.Globalization.NumberFormatInfo.CurrentInfo.NumberGroupSeparator

        Dim tNumber, tValue As String


        If DecimalSeparator <> "." Or GroupSeparator <> "," Then
            tNumber = XMLString
            tValue = Replace(tNumber, ",", "|", 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, ".", DecimalSeparator, 1, -1, CompareMethod.Binary)
            tValue = Replace(tValue, "|", GroupSeparator, 1, -1, CompareMethod.Binary)
        Else
            tValue = XMLString
        End If
        ' CInt holds the Integer range and rounds a fraction to the nearest even number; anything
        ' out of range or unparsable returns 0.
        Xml2Long = CInt(tValue)

        On Error GoTo 0

    End Function

    'Convert XML string into string
    Public Function Xml2String(ByVal XMLString As String) As String

        'Return value
        Dim rv As String = XMLString

        'Format XML string
        rv = Replace(rv, XML_DOUBLE_QUOTE, Chr(34), 1, -1, CompareMethod.Binary)
        rv = Replace(rv, XML_SINGLE_QUOTE, "'", 1, -1, CompareMethod.Binary)
        rv = Replace(rv, XML_RIGHT_BRACKET, CHARACTER_RIGHT_BRACKET, 1, -1, CompareMethod.Binary)
        rv = Replace(rv, XML_LEFT_BRACKET, CHARACTER_LEFT_BRACKET, 1, -1, CompareMethod.Binary)
        ' Ampersands are restored last, so &amp;lt; comes back as the literal text &lt; rather
        ' than as <.
        rv = Replace(rv, XML_AMPERSAND, CHARACTER_AMPERSAND, 1, -1, CompareMethod.Binary)

        'Return value
        Xml2String = rv

    End Function

    'Convert XML time string into VB time value
    Public Function Xml2TimeString(ByVal XMLString As String) As String

        Dim p1 As Integer
        Dim tTime, tTimeZone, RegionalPattern, RegionalDate As String
        Xml2TimeString = ""
        Dim tDate As String = ""
        Dim tHour As String = ""
        Dim tMinute As String = ""
        Dim tSecond As String = ""
        Dim tMonthOfDay As String = ""
        Dim tDayOfMonth As String = ""
        Dim tYearOfDate As String = ""
        On Error GoTo PROC_ERR
        tTime = ""

        'check if XML date data is prepended
        p1 = InStr(1, XMLString, "T", CompareMethod.Text)
        If p1 > 0 Then
            tTime = Mid(XMLString, p1 + 1)

            'Calc hour
            p1 = InStr(1, tTime, ":", CompareMethod.Text)
            tHour = Left(tTime, p1 - 1)
            tTime = Mid(tTime, p1 + 1)

            'Calc minute
            p1 = InStr(1, tTime, ":", CompareMethod.Text)
            tMinute = Left(tTime, p1 - 1)
            tTime = Mid(tTime, p1 + 1)

            'Calc second
            p1 = InStr(1, tTime, "-", CompareMethod.Text)
            If p1 > 0 Then
                tSecond = Left(tTime, p1 - 1)
                tTime = Mid(tTime, p1 + 1)
                tTimeZone = tTime
            Else
                tSecond = tTime
            End If
            tTime = tHour & ":" & tMinute & ":" & tSecond
        End If

        RegionalPattern = System.Globalization.DateTimeFormatInfo.CurrentInfo.LongDatePattern

        'rebuild the regional date
        RegionalDate = RegionalPattern

        RegionalDate = Replace(RegionalDate, "YYYY", tYearOfDate)
        RegionalDate = Replace(RegionalDate, "YY", tYearOfDate)

        RegionalDate = Replace(RegionalDate, "MM", tMonthOfDay)
        RegionalDate = Replace(RegionalDate, "M", tMonthOfDay)

        RegionalDate = Replace(RegionalDate, "DD", tDayOfMonth)
        RegionalDate = Replace(RegionalDate, "D", tDayOfMonth)

        ' Chr(35) is #, so the result is tTime enclosed in # marks.
        RegionalDate = Trim(Chr(35) & tTime & Chr(35))

        Return RegionalDate

PROC_ERR:
        On Error GoTo 0

    End Function

End Module
