' Holds Boolean switches that pick which MDX cell properties a query asks for, and turns them into
' a CELL PROPERTIES clause appended to a query string. Prepare_CELL_PROPERTIES reads these
' switches, IsUseCell_Properties and the selected cube's server type to decide whether the clause
' is written and which names go in it. Each property only reads or writes its backing field, so a
' change takes effect the next time the function runs.
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Server
Imports Microsoft.AnalysisServices.AdomdClient
Imports AdomdConnection = Microsoft.AnalysisServices.AdomdClient.AdomdConnection


Namespace Forms.MSOlap80.InteropAdomd
Partial Public Class FormQueryDesignerSource
    Inherits FormQueryResultsSource



    ''' <summary>
    ''' Like the other cell_ switches below, this only stores a flag; nothing is validated or sent
    ''' until Prepare_CELL_PROPERTIES builds the clause.
    ''' </summary>
    Public Property cell_FORMATTED_VALUE() As Boolean
        Get
            Return mvarFORMATTED_VALUE
        End Get
        Set(ByVal value As Boolean)
            mvarFORMATTED_VALUE = value
        End Set
    End Property

    Public Property cell_CELL_ORDINAL() As Boolean
        Get
            Return mvarCELL_ORDINAL
        End Get
        Set(ByVal value As Boolean)
            mvarCELL_ORDINAL = value
        End Set
    End Property

    Public Property cell_FORMAT_STRING() As Boolean
        Get
            Return mvarFORMAT_STRING
        End Get
        Set(ByVal value As Boolean)
            mvarFORMAT_STRING = value
        End Set
    End Property

    ''' <summary>
    ''' SOLVE_ORDER, CELL_EVALUATION_LIST and NON_EMPTY_BEHAVIOR are only written into the clause
    ''' when the cube's server type is Olap2000.
    ''' </summary>
    Public Property cell_SOLVE_ORDER() As Boolean
        Get
            Return mvarSOLVE_ORDER
        End Get
        Set(ByVal value As Boolean)
            mvarSOLVE_ORDER = value
        End Set
    End Property

    Public Property cell_CELL_EVALUATION_LIST() As Boolean
        Get
            Return mvarCELL_EVALUATION_LIST
        End Get
        Set(ByVal value As Boolean)
            mvarCELL_EVALUATION_LIST = value
        End Set
    End Property

    Public Property cell_NON_EMPTY_BEHAVIOR() As Boolean
        Get
            Return mvarNON_EMPTY_BEHAVIOR
        End Get
        Set(ByVal value As Boolean)
            mvarNON_EMPTY_BEHAVIOR = value
        End Set
    End Property

    Public Property cell_BACK_COLOR() As Boolean
        Get
            Return mvarBACK_COLOR
        End Get
        Set(ByVal value As Boolean)
            mvarBACK_COLOR = value
        End Set
    End Property

    Public Property cell_FORE_COLOR() As Boolean
        Get
            Return mvarFORE_COLOR
        End Get
        Set(ByVal value As Boolean)
            mvarFORE_COLOR = value
        End Set
    End Property


    ''' <summary>
    ''' Returns MDX unchanged when it is null or empty, or when IsUseCell_Properties is off;
    ''' otherwise returns MDX followed by two line breaks and, if any applicable switch is on, a
    ''' CELL PROPERTIES clause.
    ''' </summary>
    Private Function Prepare_CELL_PROPERTIES(ByVal MDX As String) As String

        Dim cellMDX = MDX
        If String.IsNullOrEmpty(cellMDX) Then Return MDX

        Dim ret As String = ""
        If Me.IsUseCell_Properties Then
            ' Both branches build the clause the same way; they differ only in which switches are
            ' checked and listed.
            If Me.SelectedCube.ServerType <> OlapServerType.Olap2000 Then

                ' These two line breaks are added even when no switch is on, so the result is then
                ' MDX plus a blank line.
                cellMDX &= vbCrLf & vbCrLf
                If (cell_VALUE = False AndAlso cell_FORMATTED_VALUE = False AndAlso cell_CELL_ORDINAL = False AndAlso cell_FORMAT_STRING = False AndAlso cell_BACK_COLOR = False AndAlso cell_FORE_COLOR = False AndAlso cell_FONT_SIZE = False AndAlso cell_FONT_FLAGS = False) Then
                Else
                    ' The placeholder token stands in for a line break while names are appended,
                    ' and every name carries ", " plus one token.
                    cellMDX &= "CELL PROPERTIES||€|Bljak|€||||€|Bljak|€||"
                    If cell_VALUE Then cellMDX &= "VALUE, ||€|Bljak|€||"
                    If cell_FORMATTED_VALUE Then cellMDX &= "FORMATTED_VALUE, ||€|Bljak|€||"
                    If cell_CELL_ORDINAL Then cellMDX &= "CELL_ORDINAL, ||€|Bljak|€||"

                    If cell_FORMAT_STRING Then cellMDX &= "FORMAT_STRING, ||€|Bljak|€||"
                    If cell_BACK_COLOR Then cellMDX &= "BACK_COLOR, ||€|Bljak|€||"
                    If cell_FORE_COLOR Then cellMDX &= "FORE_COLOR, ||€|Bljak|€||"
                    If cell_FONT_SIZE Then cellMDX &= "FONT_SIZE, ||€|Bljak|€||"
                    If cell_FONT_FLAGS Then cellMDX &= "FONT_FLAGS, ||€|Bljak|€||"

                    ' The token is 13 characters, so cutting 15 drops the last name's ", " and its
                    ' token. With VALUE and FORMATTED_VALUE on, the text ends "FORMATTED_VALUE"
                    ' and becomes "CELL PROPERTIES", a blank line, "VALUE," and "FORMATTED_VALUE"
                    ' on separate lines.
                    cellMDX = cellMDX.Substring(0, cellMDX.Length - 15)
                End If

                ' Runs after the trim so that only the tokens between names become line breaks.
                cellMDX = Replace$(cellMDX, "||€|Bljak|€||", vbCrLf)

            Else

                cellMDX &= vbCrLf & vbCrLf
                ' The "nothing selected" test includes the three extra switches that are only used
                ' on this branch.
                If (cell_VALUE = False AndAlso cell_FORMATTED_VALUE = False AndAlso cell_CELL_ORDINAL = False AndAlso cell_FORMAT_STRING = False AndAlso cell_BACK_COLOR = False AndAlso cell_FORE_COLOR = False AndAlso cell_FONT_SIZE = False AndAlso cell_NON_EMPTY_BEHAVIOR = False AndAlso cell_SOLVE_ORDER = False AndAlso cell_CELL_EVALUATION_LIST = False AndAlso cell_FONT_FLAGS = False) Then

                Else
                    cellMDX &= "CELL PROPERTIES||€|Bljak|€||||€|Bljak|€||"
                    If cell_VALUE Then cellMDX &= "VALUE, ||€|Bljak|€||"
                    If cell_FORMATTED_VALUE Then cellMDX &= "FORMATTED_VALUE, ||€|Bljak|€||"
                    If cell_CELL_ORDINAL Then cellMDX &= "CELL_ORDINAL, ||€|Bljak|€||"

                    If cell_FORMAT_STRING Then cellMDX &= "FORMAT_STRING, ||€|Bljak|€||"
                    If cell_BACK_COLOR Then cellMDX &= "BACK_COLOR, ||€|Bljak|€||"
                    If cell_FORE_COLOR Then cellMDX &= "FORE_COLOR, ||€|Bljak|€||"
                    If cell_FONT_SIZE Then cellMDX &= "FONT_SIZE, ||€|Bljak|€||"
                    If cell_FONT_FLAGS Then cellMDX &= "FONT_FLAGS, ||€|Bljak|€||"
                    If cell_NON_EMPTY_BEHAVIOR Then cellMDX &= "NON_EMPTY_BEHAVIOR, ||€|Bljak|€||"
                    If cell_SOLVE_ORDER Then cellMDX &= "SOLVE_ORDER, ||€|Bljak|€||"
                    If cell_CELL_EVALUATION_LIST Then cellMDX &= "CELL_EVALUATION_LIST, ||€|Bljak|€||"

                    ' Same 15-character trim as the other branch, and it depends on every appended
                    ' name ending with ", " plus the token.
                    cellMDX = cellMDX.Substring(0, cellMDX.Length - 15)
                End If

                cellMDX = Replace$(cellMDX, "||€|Bljak|€||", vbCrLf)

            End If
        End If
        ' When IsUseCell_Properties is off, this is still the unchanged input.
        Return cellMDX

    End Function

	

End Class
End Namespace
