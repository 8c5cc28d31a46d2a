' Holds one MDX command split into its clauses (WITH, the two SELECT axes, FROM, WHERE and cell
' properties) and builds new command text from those clauses. The string constructor passes the
' text and the instance to CommonRoutines.ParseMdxCommand, and the property setters normalize
' whatever they are given. The FromClause setter reduces a bracketed FROM to a bare name but keeps
' a FROM that starts with "(" intact, and InnerQuery reparses that parenthesized text into a
' second instance. The builder methods join keywords and clauses with "|" separators and pass the
' whole text through CommonRoutines.OptimizeMdxCommand. Any escaped "]]" is swapped for
' ReplaceDoubleBracketsString while brackets are scanned and swapped back afterwards, so the two
' helper calls must stay paired.
#Region " Imports "

Imports System
Imports System.Collections.Generic
Imports System.Windows.Forms

#End Region

Public Class QueryMDXParser

#Region " Private Properties "

    ''' <summary>
    ''' Backing fields for the clause properties. Each starts as "", so a getter returns "" until
    ''' its setter runs, and the builders test clauses against "" to decide which parts to emit.
    ''' </summary>
    Private mvarSourceMdx As String = ""        ' local copy
    Private mvarWithClause As String = ""       ' local copy
    Private mvarSelectClause As String = ""     ' local copy
    Private mvarFromClause As String = ""       ' local copy
    Private mvarWhereClause As String = ""      ' local copy
    Private mvarCellPropertiesClause As String = "" ' local copy

    Private mvarAxis0Clause As String = ""      ' local copy
    Private mvarAxis1Clause As String = ""            ' local copy

    ''' <summary>
    ''' Stays Nothing until InnerQuery is read while FromClause starts with "(". Each such read
    ''' replaces it with a newly parsed instance.
    ''' </summary>
    Private mvarInnerQuery As QueryMDXParser = Nothing

    ''' <summary>
    ''' Placeholder that stands in for an escaped "]]" during bracket scanning. It is public and
    ''' mutable, and every scan in the class reads it. Text that already contains this placeholder
    ''' would come back from DoubleSquareBrackets_BringBack as "]]".
    ''' </summary>
    Public ReplaceDoubleBracketsString As String = "€€|\|||€€€\|||"


#End Region

#Region " Methods "

    ''' <summary>
    ''' Leaves every clause at "". InnerQuery creates instances this way and then hands them to
    ''' ParseMdxCommand.
    ''' </summary>
    Sub New()
    End Sub


    ''' <summary>
    ''' Me.New() runs first, so the field initializers have run before the command text is handed
    ''' on.
    ''' </summary>
    Sub New(ByVal MyMdxCommand As String)
        Me.New()
        ' Passes the raw text and this instance to the same CommonRoutines routine that InnerQuery
        ' uses to fill a fresh instance.
        CommonRoutines.ParseMdxCommand(MyMdxCommand, Me)
    End Sub

#End Region

#Region " Public "

#Region " Properties "

    Public Property SourceMdx() As String
        Get
            SourceMdx = mvarSourceMdx
        End Get
        Set(ByVal Value As String)
            mvarSourceMdx = Value
            ' VB Trim removes only spaces. The first Trim exposes any leading line breaks or tabs
            ' for the strip calls, and the last Trim removes spaces that stripping uncovers. The
            ' same sequence appears in WithClause, SelectClause, WhereClause and both axis
            ' setters, so a change here should be mirrored there.
            mvarSourceMdx = Trim(mvarSourceMdx)
            mvarSourceMdx = CommonRoutines.StripLeadingTokens(mvarSourceMdx, vbCrLf)
            mvarSourceMdx = CommonRoutines.StripLeadingTokens(mvarSourceMdx, vbCr)
            mvarSourceMdx = CommonRoutines.StripLeadingTokens(mvarSourceMdx, vbLf)
            mvarSourceMdx = CommonRoutines.StripLeadingTokens(mvarSourceMdx, vbCr)
            mvarSourceMdx = CommonRoutines.StripLeadingTokens(mvarSourceMdx, vbTab)
            mvarSourceMdx = Trim(mvarSourceMdx)
        End Set
    End Property

    Public Property WithClause() As String
        Get
            WithClause = mvarWithClause
        End Get
        Set(ByVal Value As String)
            mvarWithClause = Value
            mvarWithClause = Trim(mvarWithClause)
            mvarWithClause = CommonRoutines.StripLeadingTokens(mvarWithClause, vbCrLf)
            mvarWithClause = CommonRoutines.StripLeadingTokens(mvarWithClause, vbCr)
            mvarWithClause = CommonRoutines.StripLeadingTokens(mvarWithClause, vbLf)
            mvarWithClause = CommonRoutines.StripLeadingTokens(mvarWithClause, vbCr)
            mvarWithClause = CommonRoutines.StripLeadingTokens(mvarWithClause, vbTab)
            mvarWithClause = Trim(mvarWithClause)
        End Set
    End Property

    Public Property SelectClause() As String
        Get
            SelectClause = mvarSelectClause
        End Get
        Set(ByVal Value As String)
            mvarSelectClause = Value
            mvarSelectClause = Trim(mvarSelectClause)
            mvarSelectClause = CommonRoutines.StripLeadingTokens(mvarSelectClause, vbCrLf)
            mvarSelectClause = CommonRoutines.StripLeadingTokens(mvarSelectClause, vbCr)
            mvarSelectClause = CommonRoutines.StripLeadingTokens(mvarSelectClause, vbLf)
            mvarSelectClause = CommonRoutines.StripLeadingTokens(mvarSelectClause, vbCr)
            mvarSelectClause = CommonRoutines.StripLeadingTokens(mvarSelectClause, vbTab)
            mvarSelectClause = Trim(mvarSelectClause)
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored FROM text with every square bracket removed and then trimmed, or "" when
    ''' no FROM is stored. If FROM holds a subquery, the whole parenthesized text comes back with
    ''' its brackets stripped, not a single cube name.
    ''' </summary>
    Public ReadOnly Property CubeName() As String
        Get
            Dim strCubeName As String = ""

            If (Me.mvarFromClause Is Nothing) Then
                Return strCubeName
            End If

            If (Me.mvarFromClause = "") Then
                Return strCubeName
            End If

            strCubeName = Me.mvarFromClause
            strCubeName = Replace(strCubeName, "[", "")
            strCubeName = Replace(strCubeName, "]", "")
            strCubeName = strCubeName.Trim

            Return strCubeName
        End Get
    End Property

    ''' <summary>
    ''' Hides escaped right brackets so that the scanners treat only a lone "]" as closing a name.
    ''' For example, "[a]]b]" becomes "[a" + placeholder + "b]", and the scan then stops at the
    ''' final "]". String.Replace throws when s is Nothing.
    ''' </summary>
    Public Function DoubleSquareBrackets_Remove(ByVal s As String) As String
        Return s.Replace("]]", ReplaceDoubleBracketsString)
    End Function


    ''' <summary>
    ''' Reverses DoubleSquareBrackets_Remove. It should be applied only to text that went through
    ''' that method.
    ''' </summary>
    Public Function DoubleSquareBrackets_BringBack(ByVal s As String) As String
        Return s.Replace(ReplaceDoubleBracketsString, "]]")
    End Function


    ''' <summary>
    ''' Copies the trimmed text character by character and drops some blanks that lie outside square
    ''' brackets, while text inside brackets is copied unchanged. The input must be non-empty after
    ''' trimming, because the first character is read by index. Example: "( a  b )" becomes "(a b
    ''' )". The blank after "(" and the second of the two blanks are removed, but the blank before
    ''' ")" is kept because no rule covers it.
    ''' </summary>
    Public Function RemoveExtraBlanks(ByVal mySelectString As String) As String
        Dim strTmpSelect As String
        strTmpSelect = mySelectString.Trim()
        strTmpSelect = DoubleSquareBrackets_Remove(strTmpSelect)


        Dim [cChar] As Char
        Dim cNextChar As Char
        Dim cPrevChar As Char

        Dim i As Integer
        Dim inBrackets As Boolean

        Dim strNewSelect As String = ""
        Dim needAdd As Boolean = True

        inBrackets = False

        ' A text that begins with a name starts inside brackets, because the loop never examines
        ' the first character.
        If (strTmpSelect(0) = "["c) Then
            inBrackets = True
        End If

        ' The first character is always kept, even though the loop starts at index 1.
        strNewSelect = strTmpSelect(0)

        ' The loop stops one character short of the end because it reads i + 1. A one-character
        ' text runs no iterations and is returned as it is.
        For i = 1 To (strTmpSelect.Length - 2)
            [cChar] = strTmpSelect(i)
            cPrevChar = strTmpSelect(i - 1)
            cNextChar = strTmpSelect(i + 1)

            ' needAdd is reset for each character. The blank rules compare against neighbours in
            ' the trimmed input, not against what has already been emitted, so a run of blanks
            ' keeps only its first blank.
            needAdd = True

            If (inBrackets) And ([cChar] <> "]"c) Then

                'inside of brackets nothing is removed
                strNewSelect = strNewSelect + [cChar]
            Else
                If ([cChar] = "["c) Then
                    inBrackets = True
                    strNewSelect = strNewSelect + [cChar]
                Else
                    If ([cChar] = "]"c) Then
                        inBrackets = False
                        strNewSelect = strNewSelect + [cChar]
                    Else
                        ' we are not inside of brackets
                        ' search for the bank char
                        If ([cChar] = " "c) Then

                            'remove this:
                            'blank, blank
                            If ([cChar] = " "c) And (cPrevChar = " "c) Then
                                needAdd = False
                            End If

                            'remove this
                            'blank, bracket open "("
                            If ([cChar] = " "c) And (cPrevChar = "("c) Then
                                needAdd = False
                            End If

                            'remove this
                            'blank, brace open "{"
                            If ([cChar] = " "c) And (cPrevChar = "{"c) Then
                                needAdd = False
                            End If

                            'remove this
                            'line break, blank
                            If ([cChar] = " "c) And (cPrevChar = ControlChars.Lf) Then
                                needAdd = False
                            End If

                            'remove this
                            'tab, blank
                            If ([cChar] = " "c) And (cPrevChar = vbTab) Then
                                needAdd = False
                            End If

                            'remove this
                            'blank, bracket then "(" 
                            If ([cChar] = " "c) And (cNextChar = "("c) Then
                                needAdd = False
                            End If

                            'remove this
                            'blank, brace then "{" 
                            If ([cChar] = " "c) And (cNextChar = "{"c) Then
                                needAdd = False
                            End If

                            'remove this
                            'dot, blank, bracket then "[" 
                            If ([cChar] = " "c) And (cNextChar = "["c) _
                            And (cPrevChar = "."c) Then
                                needAdd = False
                            End If

                            'remove this
                            'bracket "]", blank, dot 
                            If ([cChar] = " "c) And (cNextChar = "."c) _
                            And (cPrevChar = "]"c) Then
                                needAdd = False
                            End If

                            If (needAdd) Then
                                strNewSelect = strNewSelect + [cChar]
                            End If
                        Else
                            strNewSelect = strNewSelect + [cChar]
                        End If
                        ' if we are not inside the brackets
                        ' remove the double blanks
                    End If
                End If
            End If

        Next
        'add last char
        If (strTmpSelect.Length > 1) Then
            ' The last character is copied without checks. After the earlier String.Trim it is
            ' never white space.
            strNewSelect = strNewSelect + strTmpSelect(strTmpSelect.Length - 1)
        End If


        ' Restores the escaped "]]" sequences that were hidden at the start, so names keep their
        ' original escaping.
        strNewSelect = DoubleSquareBrackets_BringBack(strNewSelect)
        Return strNewSelect
    End Function

    ''' <summary>
    ''' Keeps only the first bracketed name from a plain FROM and stores it without brackets. A FROM
    ''' that starts with "(" is stored whole as a subquery. Example: "[Sales] x" scans "[" at 0 and
    ''' "]" at 6, is cut to "[Sales]" and is stored as "Sales". Line breaks are turned into spaces
    ''' in either case.
    ''' </summary>
    Public Overridable Property FromClause() As String
        Get
            FromClause = mvarFromClause
        End Get
        Set(ByVal Value As String)
            Dim c As Char
            Dim strTmpFrom As String = Value
            strTmpFrom = DoubleSquareBrackets_Remove(strTmpFrom)

            'assume we are inside of brackets section
            Dim inBrackets As Boolean = True
            Dim EndBracketSectionRecieved As Boolean = True
            Dim i As Integer
            Dim startLength, endLength As Integer

            ' inBrackets is True while the scan is still looking for "[", and False once it has
            ' found one. startLength and endLength record the index of that "[" and of the next
            ' "]".
            startLength = 0
            endLength = 0

            ' locking for the starting "["
            For i = 0 To (strTmpFrom.Length - 1)
                c = strTmpFrom(i)
                If inBrackets Then
                    If (c = "["c) Then
                        inBrackets = False
                        startLength = i
                    End If
                Else
                    If (c = "]"c) Then
                        EndBracketSectionRecieved = True
                        endLength = i
                        Exit For
                    End If
                End If
            Next

            ' The cut happens only when a "[" is followed by a later "]". If either is missing,
            ' both indexes stay at or below their starting values and the test fails. A leading
            ' "(" also skips the cut, so a subquery is not reduced to its first name.
            If ((startLength <> endLength) AndAlso (startLength < endLength) AndAlso Not strTmpFrom.Trim().StartsWith("(")) Then
                'move to the brackets content
                Try
                    ' The indexes refer to the text with the placeholder in place, so the cut is
                    ' taken from that text. If Substring throws, Value keeps the uncut input.
                    strTmpFrom = strTmpFrom.Substring(startLength, (endLength - startLength + 1))
                    Value = strTmpFrom
                Catch ex As Exception
                End Try
            End If


            ' Value may still contain the placeholder from the cut, so it is restored before any
            ' further checks.
            Value = DoubleSquareBrackets_BringBack(Value)
            Value = Value.Trim()
            ' Flattening line breaks keeps a multi-line subquery on one line, and the trim after
            ' it makes a leading "(" land at InStr position 1.
            Value = Replace(Value, vbCrLf, " ")
            Value = Replace(Value, vbCr, " ")
            Value = Replace(Value, vbLf, " ")
            Value = Value.Trim()

            ' The brackets of a subquery are kept, so that InnerQuery can reparse the text
            ' unchanged.
            If (InStr(Value, "(") = 1) Then
                mvarFromClause = Value
            Else
                Value = Replace(Value, "[", "")
                Value = Replace(Value, "]", "")
                Value = Value.Trim()
                mvarFromClause = Value
            End If
        End Set
    End Property

    Public Property WhereClause() As String
        Get
            WhereClause = mvarWhereClause
        End Get
        Set(ByVal Value As String)
            mvarWhereClause = Value
            mvarWhereClause = Trim(mvarWhereClause)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCrLf)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCr)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbLf)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbCr)
            mvarWhereClause = CommonRoutines.StripLeadingTokens(mvarWhereClause, vbTab)
            mvarWhereClause = Trim(mvarWhereClause)
        End Set
    End Property

    Public Property CellPropertiesClause() As String
        Get
            CellPropertiesClause = mvarCellPropertiesClause
        End Get
        Set(ByVal Value As String)
            mvarCellPropertiesClause = Value
            ' String.Trim removes all leading and trailing white space, including line breaks and
            ' tabs. The VB Trim used by the other setters removes only spaces.
            mvarCellPropertiesClause = mvarCellPropertiesClause.Trim()
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCrLf)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCr)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbLf)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbCr)
            mvarCellPropertiesClause = CommonRoutines.StripLeadingTokens(mvarCellPropertiesClause, vbTab)
            mvarCellPropertiesClause = mvarCellPropertiesClause.Trim()
        End Set
    End Property

    Public Property Axis0Clause() As String
        Get
            Axis0Clause = mvarAxis0Clause
        End Get
        Set(ByVal Value As String)
            mvarAxis0Clause = Value
            mvarAxis0Clause = Trim(mvarAxis0Clause)
            mvarAxis0Clause = CommonRoutines.StripLeadingTokens(mvarAxis0Clause, vbCrLf)
            mvarAxis0Clause = CommonRoutines.StripLeadingTokens(mvarAxis0Clause, vbCr)
            mvarAxis0Clause = CommonRoutines.StripLeadingTokens(mvarAxis0Clause, vbLf)
            mvarAxis0Clause = CommonRoutines.StripLeadingTokens(mvarAxis0Clause, vbCr)
            mvarAxis0Clause = CommonRoutines.StripLeadingTokens(mvarAxis0Clause, vbTab)
            mvarAxis0Clause = Trim(mvarAxis0Clause)
        End Set
    End Property

    Public Property Axis1Clause() As String
        Get
            Axis1Clause = mvarAxis1Clause
        End Get
        Set(ByVal Value As String)
            mvarAxis1Clause = Value
            mvarAxis1Clause = Trim(mvarAxis1Clause)
            mvarAxis1Clause = CommonRoutines.StripLeadingTokens(mvarAxis1Clause, vbCrLf)
            mvarAxis1Clause = CommonRoutines.StripLeadingTokens(mvarAxis1Clause, vbCr)
            mvarAxis1Clause = CommonRoutines.StripLeadingTokens(mvarAxis1Clause, vbLf)
            mvarAxis1Clause = CommonRoutines.StripLeadingTokens(mvarAxis1Clause, vbCr)
            mvarAxis1Clause = CommonRoutines.StripLeadingTokens(mvarAxis1Clause, vbTab)
            mvarAxis1Clause = Trim(mvarAxis1Clause)
        End Set
    End Property


    ''' <summary>
    ''' Reparses the subquery on every read while FromClause starts with "(", and otherwise returns
    ''' the stored instance, which is Nothing if no subquery was ever seen. ChangeCubeName reads
    ''' this property several times, and each read parses again.
    ''' </summary>
    Public ReadOnly Property InnerQuery() As QueryMDXParser
        'readonly
        Get

            If InStr(Me.FromClause, "(") = 1 Then

                Dim strNewMdx As String = ""
                ' Mid is 1-based, so this drops the first and the last character. For example,
                ' "(SELECT a ON 0 FROM [c])" becomes "SELECT a ON 0 FROM [c]", assuming the text
                ' ends with ")".
                strNewMdx = Mid(Me.FromClause, 2, Me.FromClause.Length - 2)
                Me.mvarInnerQuery = New QueryMDXParser()

                CommonRoutines.ParseMdxCommand(strNewMdx, Me.mvarInnerQuery)

            End If

            Return Me.mvarInnerQuery

        End Get
    End Property


    ''' <summary>
    ''' As the class's default property, it takes an axis clause, drops a leading "NON EMPTY"
    ''' (matched case-insensitively) and splits off any trailing DIMENSION PROPERTIES part. Example:
    ''' "non empty {[A]}" returns "{[A]}", while "{[A]}" with no prefix is returned unchanged.
    ''' </summary>
    Default Public ReadOnly Property NoNonEmpytString(ByVal MyAxisClause As String) As String
        'readonly
        Get
            Dim strAxisClause As String = ""
            Dim strDimensionProperties As String
            Dim nStartPos As Integer

            strDimensionProperties = ""

            'verify if we have a DimensionProperties token
            'and cut the rest of the string
            nStartPos = InStr(1, MyAxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)
            ' Mid with no length argument takes everything from the keyword to the end of the
            ' clause.
            If nStartPos > 0 Then
                strDimensionProperties = Mid(MyAxisClause, nStartPos)
            Else
                strDimensionProperties = ""
            End If

            ' if there is no dimension properties
            ' pass a whole string
            If (strDimensionProperties = "") Then
                ' The prefix test runs on the trimmed text, but the cut at character 10 runs on
                ' the untrimmed argument. The two agree only when the clause has no leading
                ' spaces, which holds for values that come from the axis setters.
                If UCase(Left(Trim(MyAxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
                    strAxisClause = Trim(Mid(MyAxisClause, Len("NON EMPTY") + 1))
                Else
                    strAxisClause = MyAxisClause
                End If
            Else
                'we have some dimension properties
                'lets check if we have a "NON EMPTY" string in the axis clause

                If UCase(Left(Trim(MyAxisClause), Len("NON EMPTY"))) = "NON EMPTY" Then
                    strAxisClause = Trim(Mid(MyAxisClause, Len("NON EMPTY") + 1))

                    'cut the dimension properties
                    ' verify if we have a DimensionProperties token
                    'and cut the rest of the string
                    nStartPos = InStr(1, strAxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)
                    strDimensionProperties = Mid(strAxisClause, nStartPos)
                    ' Left with nStartPos - 1 keeps only the text before the keyword, which is
                    ' then passed through OptimizeMdxCommand.
                    strAxisClause = CommonRoutines.OptimizeMdxCommand(Left(strAxisClause, nStartPos - 1))
                Else
                    'cut the dimension properties
                    ' verify if we have a DimensionProperties token
                    'and cut the rest of the string
                    strAxisClause = MyAxisClause
                    nStartPos = InStr(1, strAxisClause, "DIMENSION PROPERTIES", CompareMethod.Text)
                    strDimensionProperties = Mid(strAxisClause, nStartPos)
                    strAxisClause = CommonRoutines.OptimizeMdxCommand(Left(strAxisClause, nStartPos - 1))

                End If
            End If

            ' The pieces are appended with "|" separators, the same form the command builders
            ' below pass to OptimizeMdxCommand.
            If (strDimensionProperties <> "") Then
                strAxisClause = strAxisClause + "|"
                strAxisClause = strAxisClause + "DIMENSION PROPERTIES|"
                strAxisClause = strAxisClause + strDimensionProperties + "|"
            End If

            Return strAxisClause
        End Get
    End Property

#End Region

#Region " Methods "

    ''' <param name="MyInnerMdx">inner mdx command</param>
    Public Function InsertInnerQuery(ByVal MyInnerMdx As String) As String
        ' combines the Inner mdx command with the outer mdx command
        ' cuts the from clause
        ' and adds the inner query
        Dim strMdx As String = ""

        ' The WITH section is emitted only when a WITH clause was parsed, so calculated members
        ' defined there stay visible to the rebuilt query.
        If Not (Me.WithClause = "") Then
            strMdx = strMdx + "WITH|" + Me.WithClause + "|"
        End If

        strMdx = strMdx + "SELECT|"

        If Not (Me.Axis0Clause = "") Then
            strMdx = strMdx + Me.Axis0Clause + "|"
            strMdx = strMdx + "ON AXIS(0)|"
        End If

        If Not (Me.Axis1Clause = "") Then
            strMdx = strMdx + ",|"
            strMdx = strMdx + Me.Axis1Clause + "|"
            strMdx = strMdx + "ON AXIS(1)|"
        End If

        'from new inner mdx command
        strMdx = strMdx + "FROM|"
        ' The supplied inner command is wrapped in parentheses, the form that the FromClause
        ' setter keeps intact and InnerQuery unwraps.
        strMdx = strMdx + "(|"
        strMdx = strMdx + MyInnerMdx + "|"
        strMdx = strMdx + ")|"

        If Not (Me.WhereClause = "") Then
            strMdx = strMdx + "WHERE|" + Me.WhereClause
        End If

        ' OptimizeMdxCommand receives the whole "|"-separated text, and its result is returned as
        ' is.
        strMdx = CommonRoutines.OptimizeMdxCommand(strMdx)

        Return strMdx
    End Function

    ''' <summary>
    ''' Builds a plain SELECT over the given cube from this instance's axes, with each axis passed
    ''' through NoNonEmpytString. WITH and WHERE are left out. MyCubeName is wrapped in brackets
    ''' here, so it should be a bare name such as the one CubeName returns.
    ''' </summary>
    Public Function GetInnerQueryMDXCommand(ByVal MyCubeName As String) As String
        Dim strMDXCommand As String = ""

        If Not (Me.Axis0Clause = "") And Not (Me.Axis1Clause = "") Then
            strMDXCommand = strMDXCommand + "SELECT|"
            ' Me.NoNonEmpytString(...) is the class's default property, used here by name.
            strMDXCommand = strMDXCommand + Me.NoNonEmpytString(Me.Axis0Clause) + "|"
            strMDXCommand = strMDXCommand + "ON AXIS(0)|"

            strMDXCommand = strMDXCommand + ",|"
            strMDXCommand = strMDXCommand + Me.NoNonEmpytString(Me.Axis1Clause) + "|"
            strMDXCommand = strMDXCommand + "ON AXIS(1)|"

            'add the From clause
            strMDXCommand = strMDXCommand + "FROM|"
            strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
        Else
            ' With only one axis present, the query still uses a single SELECT. Example: only
            ' Axis1Clause "{[A]}" with cube "C" gives "SELECT|{[A]}|ON AXIS(0)|FROM|[C]|", because
            ' that lone axis is placed on axis 0. With no axes at all, an empty text is passed on.
            If Not (Me.Axis0Clause = "") Then
                strMDXCommand = strMDXCommand + "SELECT|"
                strMDXCommand = strMDXCommand + Me.NoNonEmpytString(Me.Axis0Clause) + "|"
                strMDXCommand = strMDXCommand + "ON AXIS(0)|"

                'add the From clause
                strMDXCommand = strMDXCommand + "FROM|"
                strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
            End If

            If Not (Me.Axis1Clause = "") Then
                strMDXCommand = strMDXCommand + "SELECT|"
                strMDXCommand = strMDXCommand + Me.NoNonEmpytString(Me.Axis1Clause) + "|"
                strMDXCommand = strMDXCommand + "ON AXIS(0)|"

                'add the From clause
                strMDXCommand = strMDXCommand + "FROM|"
                strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
            End If
        End If

        strMDXCommand = CommonRoutines.OptimizeMdxCommand(strMDXCommand)

        Return strMDXCommand

    End Function

    ''' <summary>
    ''' Rebuilds the command with the same WITH, axes and WHERE, but with MyCubeName in FROM. When a
    ''' subquery exists, the cube name goes into the subquery's FROM instead, and the subquery's
    ''' axes and WHERE are copied. Anything in the subquery's own FROM, including a deeper subquery,
    ''' is replaced by [MyCubeName].
    ''' </summary>
    Public Function ChangeCubeName(ByVal MyCubeName As String) As String
        ' rebuilds the mdx command
        ' with the given cube name in the from clause
        Dim strMdx As String = ""

        If Not (Me.WithClause = "") Then
            strMdx = strMdx + "WITH|" + Me.WithClause + "|"
        End If

        strMdx = strMdx + "SELECT|"

        If Not (Me.Axis0Clause = "") Then
            strMdx = strMdx + Me.Axis0Clause + "|"
            strMdx = strMdx + "ON AXIS(0)|"
        End If

        If Not (Me.Axis1Clause = "") Then
            strMdx = strMdx + ",|"
            strMdx = strMdx + Me.Axis1Clause + "|"
            strMdx = strMdx + "ON AXIS(1)|"
        End If

        strMdx = strMdx + "FROM|"

        'has inner query
        If Not (Me.InnerQuery Is Nothing) Then

            strMdx = strMdx + "(|"
            strMdx = strMdx + "SELECT|"

            If Not (Me.InnerQuery.Axis0Clause = "") Then
                strMdx = strMdx + Me.InnerQuery.Axis0Clause + "|"
                strMdx = strMdx + "ON AXIS(0)|"
            End If

            If Not (Me.InnerQuery.Axis1Clause = "") Then
                strMdx = strMdx + ",|"
                strMdx = strMdx + Me.InnerQuery.Axis1Clause + "|"
                strMdx = strMdx + "ON AXIS(1)|"
            End If

            strMdx = strMdx + "FROM|"
            strMdx = strMdx + "[" + MyCubeName + "]|"

            If Not (Me.InnerQuery.WhereClause = "") Then
                strMdx = strMdx + "WHERE|" + Me.InnerQuery.WhereClause
            End If
            strMdx = strMdx + ")|"
        Else
            ' Without a subquery, the cube name alone becomes the outer FROM.
            strMdx = strMdx + "[" + MyCubeName + "]|"
        End If
        ' The outer WHERE is appended after the FROM part, whether that part is a plain cube or a
        ' subquery.
        If Not (Me.WhereClause = "") Then
            strMdx = strMdx + "WHERE|" + Me.WhereClause
        End If

        strMdx = CommonRoutines.OptimizeMdxCommand(strMdx)
        Return strMdx
    End Function


    ''' <summary>
    ''' Same layout as GetInnerQueryMDXCommand, but the axis clauses are copied as stored. Any NON
    ''' EMPTY or DIMENSION PROPERTIES text therefore stays in the output, and a lone Axis1Clause is
    ''' still placed ON AXIS(0).
    ''' </summary>
    Public Function GetInnerQueryMDXCommand1(ByVal MyCubeName As String) As String
        Dim strMDXCommand As String = ""

        If Not (Me.Axis0Clause = "") And Not (Me.Axis1Clause = "") Then
            strMDXCommand = strMDXCommand + "SELECT|"
            strMDXCommand = strMDXCommand + Me.Axis0Clause + "|"
            strMDXCommand = strMDXCommand + "ON AXIS(0)|"

            strMDXCommand = strMDXCommand + ",|"
            strMDXCommand = strMDXCommand + Me.Axis1Clause + "|"
            strMDXCommand = strMDXCommand + "ON AXIS(1)|"

            'add the From clause
            strMDXCommand = strMDXCommand + "FROM|"
            strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
        Else
            If Not (Me.Axis0Clause = "") Then
                strMDXCommand = strMDXCommand + "SELECT|"
                strMDXCommand = strMDXCommand + Me.Axis0Clause + "|"
                strMDXCommand = strMDXCommand + "ON AXIS(0)|"

                'add the From clause
                strMDXCommand = strMDXCommand + "FROM|"
                strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
            End If

            If Not (Me.Axis1Clause = "") Then
                strMDXCommand = strMDXCommand + "SELECT|"
                strMDXCommand = strMDXCommand + Me.Axis1Clause + "|"
                strMDXCommand = strMDXCommand + "ON AXIS(0)|"

                'add the From clause
                strMDXCommand = strMDXCommand + "FROM|"
                strMDXCommand = strMDXCommand + "[" + MyCubeName + "]|"
            End If
        End If

        strMDXCommand = CommonRoutines.OptimizeMdxCommand(strMDXCommand)

        Return strMDXCommand

    End Function
#End Region

#End Region

End Class

''' <summary>
''' A plain typed list of QueryMDXParser instances. It adds no members to List(Of QueryMDXParser).
''' </summary>
Public Class QueryMDXParsers
    Inherits List(Of QueryMDXParser)
End Class
