''' <summary>
''' This Class contains the constants used by the QueryContext 
''' </summary>
Public Class QueryContextConstants
    'token dilimiters
    Public Const CHARACTER_LEFT_BRACKET As String = "<"
    Public Const CHARACTER_RIGHT_BRACKET As String = ">"
    Public Const CHARACTER_AMPERSAND As String = "&"
    Public Const CHARACTER_FORWARD_SLASH As String = "/"
    Public Const CHARACTER_BACK_SLASH As String = "\"
    ''' <summary>
    ''' The XML_* values are the standard XML entity spellings of the raw characters above. When
    ''' escaping text, the ampersand must be replaced first, or the "&amp;" inside entities already
    ''' written would be escaped a second time.
    ''' </summary>
    Public Const XML_LEFT_BRACKET As String = "&lt;"
    Public Const XML_RIGHT_BRACKET As String = "&gt;"
    Public Const XML_AMPERSAND As String = "&amp;"
    Public Const XML_SINGLE_QUOTE As String = "&apos;"
    Public Const XML_DOUBLE_QUOTE As String = "&quot;"
    ''' <summary>
    ''' These are pieces for building tags around a name: XML_START_OPEN &amp; "Cell" &amp;
    ''' XML_START_CLOSE gives "&lt;Cell&gt;", and XML_END_OPEN &amp; "Cell" &amp; XML_END_CLOSE
    ''' gives "&lt;/Cell&gt;". The start and end pieces must be used in matching pairs.
    ''' </summary>
    Public Const XML_START_OPEN As String = "<"
    Public Const XML_START_CLOSE As String = ">"
    Public Const XML_END_OPEN As String = "</"
    Public Const XML_END_CLOSE As String = ">"

    ''' <summary>
    ''' These three distinct codes, 1 to 3, classify a parameter. Only their distinctness matters,
    ''' so a new kind needs a new unused number.
    ''' </summary>
    Public Const PARAMETER_OLAP_SYNTAX_ELEMENT As Integer = 1
    Public Const PARAMETER_STANDALONE_STRING As Integer = 2
    Public Const PARAMETER_STANDALONE_NUMBER As Integer = 3

    ''' <summary>
    ''' The automatic display caps are 10 columns and 100 rows.
    ''' </summary>
    Public Const AUTO_DISPLAY_COLUMNS_LIMIT As Integer = 10
    Public Const AUTO_DISPLAY_ROWS_LIMIT As Integer = 100

    ''' <summary>
    ''' The level threshold is a member count. Both timeouts are in seconds, so 60 means one minute.
    ''' </summary>
    Public Const DEFAULT_LARGE_LEVEL_TRESHOLD As Integer = 1000
    Public Const DEFAULT_OLAP_CONNECTION_TIMEOUT As Integer = 60 '(seconds)
    Public Const DEFAULT_WRITEBACK_TIMEOUT As Integer = 60 '(seconds)
    Public Const DEFAULT_HTTP_URL As String = "Msolap.asp"
    ''' <summary>
    ''' Per the trailing notes, both ports give way to a port written in a supplied URL. 80 and 443
    ''' are the standard HTTP and HTTPS ports.
    ''' </summary>
    Public Const DEFAULT_HTTP_PORT As Integer = 80 '(ignored if an URL is provided and contains a port number)
    Public Const DEFAULT_SSL_PORT As Integer = 443 '(ignored if an URL is provided and contains a port number)

    ''' <summary>
    ''' These two codes, 1 and 2, mark the origin of a function.
    ''' </summary>
    Public Const MSMD_SCHEMA_FUNCTIONS_ORIGIN_MSOLAP As Integer = 1
    Public Const MSMD_FUNCTIONS_ORIGIN_UDF As Integer = 2

    ''' <summary>
    ''' These two scope codes, 1 and 2, mark whether a set is global or per session.
    ''' </summary>
    Public Const MDSET_SCOPE_GLOBAL As Integer = 1
    Public Const MDSET_SCOPE_SESSION As Integer = 2
    Public Const OLAP_SERVER_FUNCTION_COUNT As Integer = 147

    'Mdx definition tokens
    Public Const TOKEN_WITH As String = "WITH"
    Public Const TOKEN_SET As String = "SET"
    Public Const TOKEN_MEMBER As String = "MEMBER"
    Public Const TOKEN_CACHE As String = "CACHE"
    Public Const TOKEN_CELL_CALCULATION As String = "CELL CALCULATION"
    Public Const TOKEN_PROPERTIES As String = "PROPERTIES"
    Public Const TOKEN_SELECT As String = "SELECT"
    Public Const TOKEN_FROM As String = "FROM"
    Public Const TOKEN_WHERE As String = "WHERE"
    ''' <summary>
    ''' TOKEN_AXIS ends with an open parenthesis, so an axis number and TOKEN_CLOSING_FUNCTION must
    ''' follow it, as in "ON AXIS(3)". The named axis tokens need nothing after them.
    ''' </summary>
    Public Const TOKEN_AXIS As String = "ON AXIS("
    Public Const TOKEN_COLUMNS As String = "ON COLUMNS"
    Public Const TOKEN_ROWS As String = "ON ROWS"
    Public Const TOKEN_PAGES As String = "ON PAGES"
    Public Const TOKEN_SECTIONS As String = "ON SECTIONS"
    Public Const TOKEN_CHAPTERS As String = "ON CHAPTERS"
    Public Const TOKEN_SOLVEORDER As String = "SOLVEORDER"
    Public Const TOKEN_FORMAT_STRING As String = "FORMAT_STRING"
    Public Const TOKEN_FORE_COLOR As String = "FORE_COLOR"
    Public Const TOKEN_BACK_COLOR As String = "BACK_COLOR"
    Public Const TOKEN_CELL As String = "CELL"
    Public Const TOKEN_AS As String = "AS"
    Public Const TOKEN_DIMENSION_PROPERTIES As String = "DIMENSION PROPERTIES"
    ''' <summary>
    ''' The leading dot lets this token be appended straight to a member, so "[Sales]" &amp;
    ''' TOKEN_DATAMEMBER gives "[Sales].DATAMEMBER".
    ''' </summary>
    Public Const TOKEN_DATAMEMBER As String = ".DATAMEMBER"

    'dimension members retrieval tokens
    Public Const TOKEN_MEMBERS As String = ".AllMembers"
    Public Const TOKEN_MEMBERS_1 As String = ".Members"
    Public Const TOKEN_MEMBERS_2 As String = " "
    ''' <summary>
    ''' Like TOKEN_MEMBERS and TOKEN_MEMBERS_1, this token starts with a dot so that it follows a
    ''' dimension, level or member name directly.
    ''' </summary>
    Public Const TOKEN_CHILDREN As String = ".CHILDREN"
    Public Const TOKEN_UNION As String = "Union"

    'member key separator tokens
    Public Const TOKEN_MEMBER_SEPARATOR As String = "].["
    ''' <summary>
    ''' TOKEN_MEMBER_SEPARATOR joins bracketed names, as in "[Time" &amp; "].[" &amp; "1997]" giving
    ''' "[Time].[1997]". The extended separator gives the key form "[Time].&amp;[1997]" instead.
    ''' </summary>
    Public Const TOKEN_MEMBER_EXTENDED_SEPARATOR As String = "].&["
    Public Const TOKEN_REVERSE_MEMBER_SEPARATOR As String = "[.]"

    Public Const TOKEN_NON_EMPTY As String = "NON EMPTY"
    Public Const TOKEN_NON_EMPTY_CROSS_JOIN As String = "NonEmptyCrossjoin"
    Public Const TOKEN_HIERARCHIZE As String = "HIERARCHIZE"

    'Measures related tokens
    Public Const TOKEN_MEASURES As String = "Measures"
    Public Const TOKEN_MEASURES_LEVEL As String = "MeasuresLevel"
    Public Const TOKEN_MEASURES_LEVEL_IN_BRACKETS As String = "[MeasuresLevel]"
    ''' <summary>
    ''' This value equals TOKEN_MEASURES_IN_BRACKETS &amp; TOKEN_POINT_DELIMITER &amp;
    ''' TOKEN_MEASURES_LEVEL_IN_BRACKETS, written out as one literal. It must be kept in step by
    ''' hand if either part changes.
    ''' </summary>
    Public Const TOKEN_MEASURES_COMPLETE_LEVEL_IN_BRACKETS As String = "[Measures].[MeasuresLevel]"
    Public Const TOKEN_MEASURES_IN_BRACKETS As String = "[Measures]"
    ''' <summary>
    ''' These are English and Croatian spellings of the same label.
    ''' </summary>
    Public Const TOKEN_SELECTED_MEASURES_ENGLISH As String = "Selected Measure(s)"
    Public Const TOKEN_SELECTED_MEASURES_CROATIAN As String = "Odabrane mjere"

    'simbolic delimiters
    Public Const TOKEN_OPENING_FUNCTION As String = "("
    Public Const TOKEN_CLOSING_FUNCTION As String = ")"
    Public Const TOKEN_OPENING_BRACKET As String = "["
    Public Const TOKEN_CLOSING_BRACKET As String = "]"
    Public Const TOKEN_OPENING_SET As String = "{"
    Public Const TOKEN_CLOSING_SET As String = "}"
    ''' <summary>
    ''' These are the guillemet characters « and », separate from the XML angle brackets.
    ''' </summary>
    Public Const TAG_LEFT_QUOTE As String = "«"
    Public Const TAG_RIGHT_QUOTE As String = "»"
    Public Const TOKEN_SPACE As String = " "
    Public Const TOKEN_SINGLE_QUOTE As String = "'"
    ''' <summary>
    ''' In VB, """" is a one-character string holding a single double quote.
    ''' </summary>
    Public Const TOKEN_DOUBLE_QUOTE As String = """"
    Public Const TOKEN_RANGE_DELIMITER As String = ":"
    Public Const TOKEN_COMMA_DELIMITER As String = ","
    Public Const TOKEN_POINT_DELIMITER As String = "."

    Public Const TOKEN_MATH_SUM As String = "Sum"
    Public Const TOKEN_MATH_RANK As String = "Rank"
    Public Const TOKEN_MATH_DIVIDE As String = "/"
    Public Const TOKEN_MATH_MULTIPLY As String = "*"

    Public Const TOKEN_MDX_DELIMITER As String = "|"

    ''' <summary>
    ''' A parameter placeholder is wrapped as "&lt;&lt;Year&gt;&gt;". Because it begins with the
    ''' same character as CHARACTER_LEFT_BRACKET, a search for "&lt;" will also find placeholders.
    ''' </summary>
    Public Const TOKEN_PARAMETER_OPENING_SEPARATOR As String = "<<"
    Public Const TOKEN_PARAMETER_CLOSING_SEPARATOR As String = ">>"
    ''' <summary>
    ''' These are a block-comment pair plus two inline comment styles, "//" and "--".
    ''' </summary>
    Public Const TOKEN_OPENING_COMMENT As String = "/*"
    Public Const TOKEN_CLOSING_COMMENT As String = "*/"
    Public Const TOKEN_INLINE_COMMENT_C As String = "//"
    Public Const TOKEN_INLINE_COMMENT_SQL As String = "--"

    ''' <summary>
    ''' This is the literal text kept for a cell whose value is not numeric.
    ''' </summary>
    Public Const TOKEN_CELL_NOT_NUMERIC As String = "#Error#"
    ''' <summary>
    ''' This is three spaces, so each tab replaced with it widens the text by two characters.
    ''' </summary>
    Public Const TOKEN_TAB_TO_SPACE As String = "   "

    Public Const TOKEN_CASE As String = "CASE"
    Public Const TOKEN_END As String = "END"

    ' Strings for cell properties
    Public Const TOKEN_CELL_PROPERTIES As String = "CELL PROPERTIES"

    ''' <summary>
    ''' These names match, in the same order, the list spelled out in TOKEN_CELL_PROPERTIES_ALL.
    ''' CELL_PROPERTY_FORMAT_STRING has the same text as TOKEN_FORMAT_STRING, and the two colour
    ''' names match TOKEN_FORE_COLOR and TOKEN_BACK_COLOR.
    ''' </summary>
    Public Const CELL_PROPERTY_VALUE As String = "VALUE"
    Public Const CELL_PROPERTY_FORMATTED_VALUE As String = "FORMATTED_VALUE"
    Public Const CELL_PROPERTY_ORDINAL As String = "CELL_ORDINAL"
    Public Const CELL_PROPERTY_FORMAT_STRING As String = "FORMAT_STRING"
    Public Const CELL_PROPERTY_SOLVE_ORDER As String = "SOLVE_ORDER"
    Public Const CELL_PROPERTY_EVALUATION_LIST As String = "CELL_EVALUATION_LIST"
    Public Const CELL_PROPERTY_NON_EMPTY_BEHAVIOR As String = "NON_EMPTY_BEHAVIOR"
    Public Const CELL_PROPERTY_BACK_COLOR As String = "BACK_COLOR"
    Public Const CELL_PROPERTY_FORE_COLOR As String = "FORE_COLOR"
    Public Const CELL_PROPERTY_FONT_NAME As String = "FONT_NAME"
    Public Const CELL_PROPERTY_FONT_SIZE As String = "FONT_SIZE"
    Public Const CELL_PROPERTY_FONT_FLAGS As String = "FONT_FLAGS"

    ''' <summary>
    ''' The list repeats the CELL_PROPERTY_* names as literals rather than referring to them, so
    ''' renaming one of those constants does not change this text. Each name except the last ends in
    ''' ", " and is followed by a CR-LF pair.
    ''' </summary>
    Public Const TOKEN_CELL_PROPERTIES_ALL As String = "CELL PROPERTIES " & vbCrLf & _
                                                        "VALUE, " & vbCrLf & _
                                                        "FORMATTED_VALUE, " & vbCrLf & _
                                                        "CELL_ORDINAL, " & vbCrLf & _
                                                        "FORMAT_STRING, " & vbCrLf & _
                                                        "SOLVE_ORDER, " & vbCrLf & _
                                                        "CELL_EVALUATION_LIST, " & vbCrLf & _
                                                        "NON_EMPTY_BEHAVIOR, " & vbCrLf & _
                                                        "BACK_COLOR, " & vbCrLf & _
                                                        "FORE_COLOR, " & vbCrLf & _
                                                        "FONT_NAME, " & vbCrLf & _
                                                        "FONT_SIZE, " & vbCrLf & _
                                                        "FONT_FLAGS"

    ' Default cell property values for combined cube node
    Public Const DEFAULT_CELL_VALUE As String = ""
    ''' <summary>
    ''' The string defaults are empty, font size, flags and solve order default to 0, and both
    ''' colours default to -1.
    ''' </summary>
    Public Const DEFAULT_CELL_FORMATTED_VALUE As String = ""
    Public Const DEFAULT_CELL_FORMAT_STRING As String = ""
    Public Const DEFAULT_CELL_BACK_COLOR As Integer = -1
    Public Const DEFAULT_CELL_FORE_COLOR As Integer = -1
    Public Const DEFAULT_CELL_FONT_NAME As String = ""
    Public Const DEFAULT_CELL_FONT_SIZE As Integer = 0
    Public Const DEFAULT_CELL_FONT_FLAGS As Integer = 0
    Public Const DEFAULT_CELL_SOLVE_ORDER As Integer = 0
    Public Const DEFAULT_CELL_EVALUATION_LIST As String = ""
    Public Const DEFAULT_CELL_NON_EMPTY_BEHAVIOUR As String = ""
    Public Const DEFAULT_CELL_NOTE As String = ""

    ' Font flags
    Public Const CELL_FONT_FLAGS_MDFF_BOLD As Integer = 1
    ''' <summary>
    ''' The flags are distinct powers of two, so they combine with Or and are tested with And. For
    ''' example, bold plus underline is 1 Or 4 = 5, and 5 And 2 = 0 shows italic is off.
    ''' </summary>
    Public Const CELL_FONT_FLAGS_MDFF_ITALIC As Integer = 2
    Public Const CELL_FONT_FLAGS_MDFF_UNDERLINE As Integer = 4
    Public Const CELL_FONT_FLAGS_MDFF_STRIKEOUT As Integer = 8

    ''' <summary>
    ''' These two values, 0 and 1, record which axis carries the measures.
    ''' </summary>
    Public Const MEASURES_IN_COLUMNS As Integer = 0
    Public Const MEASURES_IN_ROWS As Integer = 1

    ''' <summary>
    ''' The spaces around the bar make this differ from TOKEN_MDX_DELIMITER, so joining "A" and "B"
    ''' gives "A | B", and splitting must use the spaced form.
    ''' </summary>
    Public Const PATH_SEPARATOR As String = " | "
End Class
