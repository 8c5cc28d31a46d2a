' Holds the fixed strings the parser matches or writes: single characters, MDX keywords and axis
' clauses, member path separators and suffixes, measure names, delimiters, parameter markers and
' comment markers. The class holds only String constants and is Friend, so these values are
' visible only inside this assembly.
Option Explicit On

Friend Class ParserConstants
    Public Const CHARACTER_LEFT_BRACKET As String = "<"
    Public Const CHARACTER_RIGHT_BRACKET As String = ">"
    Public Const CHARACTER_AMPERSAND As String = "&"
    Public Const CHARACTER_FORWARD_SLASH As String = "/"
    Public Const CHARACTER_BACK_SLASH As String = "\"
    'MDX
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
    ''' Ends with an opening parenthesis, so the axis number and the closing parenthesis must follow
    ''' it in the query text.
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
    'Members
    Public Const TOKEN_DATAMEMBER As String = ".DATAMEMBER"
    Public Const TOKEN_MEMBERS As String = ".ALLMEMBERS"
    Public Const TOKEN_MEMBERS_1 As String = ".MEMBERS"
    Public Const TOKEN_MEMBERS_2 As String = " "
    Public Const TOKEN_CHILDREN As String = ".CHILDREN"
    Public Const TOKEN_UNION As String = "Union"
    Public Const TOKEN_MEMBER_SEPARATOR As String = "].["
    ''' <summary>
    ''' In MDX the ampersand before the opening bracket names a member by its key rather than its
    ''' name, e.g. [Product].&amp;[12].
    ''' </summary>
    Public Const TOKEN_MEMBER_EXTENDED_SEPARATOR As String = "].&["
    ''' <summary>
    ''' Holds the same three characters as TOKEN_MEMBER_SEPARATOR, in reverse order.
    ''' </summary>
    Public Const TOKEN_REVERSE_MEMBER_SEPARATOR As String = "[.]"
    Public Const TOKEN_NON_EMPTY As String = "NON EMPTY"
    Public Const TOKEN_HIERARCHIZE As String = "HIERARCHIZE"
    'Measures
    Public Const TOKEN_MEASURES As String = "Measures"
    Public Const TOKEN_MEASURES_LEVEL As String = "MeasuresLevel"
    Public Const TOKEN_MEASURES_LEVEL_IN_BRACKETS As String = "[MeasuresLevel]"
    Public Const TOKEN_MEASURES_COMPLETE_LEVEL_IN_BRACKETS As String = "[Measures].[MeasuresLevel]"
    Public Const TOKEN_MEASURES_IN_BRACKETS As String = "[Measures]"
    ''' <summary>
    ''' An English caption, followed by its Croatian counterpart for the same label.
    ''' </summary>
    Public Const TOKEN_SELECTED_MEASURES_ENGLISH As String = "Selected Measure(s)"
    Public Const TOKEN_SELECTED_MEASURES_CROATIAN As String = "Odabrane mjere"
    Public Const TOKEN_OPENING_FUNCTION As String = "("
    Public Const TOKEN_CLOSING_FUNCTION As String = ")"
    Public Const TOKEN_OPENING_BRACKET As String = "["
    Public Const TOKEN_CLOSING_BRACKET As String = "]"
    Public Const TOKEN_OPENING_SET As String = "{"
    Public Const TOKEN_CLOSING_SET As String = "}"
    Public Const TOKEN_SPACE As String = " "
    Public Const TOKEN_SINGLE_QUOTE As String = "'"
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
    ''' Parameter markers double the single angle brackets above, so text between &lt;&lt; and
    ''' &gt;&gt; stands apart from a lone &lt; or &gt; used in comparisons.
    ''' </summary>
    Public Const TOKEN_PARAMETER_OPENING_SEPARATOR As String = "<<"
    Public Const TOKEN_PARAMETER_CLOSING_SEPARATOR As String = ">>"
    ''' <summary>
    ''' The block markers open and close a span; the two inline markers, in C and SQL style, run to
    ''' the end of the line.
    ''' </summary>
    Public Const TOKEN_OPENING_COMMENT As String = "/*"
    Public Const TOKEN_CLOSING_COMMENT As String = "*/"
    Public Const TOKEN_INLINE_COMMENT_C As String = "//"
    Public Const TOKEN_INLINE_COMMENT_SQL As String = "--"
    ''' <summary>
    ''' Cell text that marks an error instead of a number.
    ''' </summary>
    Public Const TOKEN_CELL_NOT_NUMERIC As String = "#Error#"
    ''' <summary>
    ''' Three spaces, not a tab character.
    ''' </summary>
    Public Const TOKEN_TAB_TO_SPACE As String = "   "

End Class
