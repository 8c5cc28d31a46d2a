' Wraps a cube level as a selectable member set and lets such sets be chained, with each link
' applying one CPInnerFunction (TopCount, Filter, Order, Item, drill-down and others) to the set
' produced by the link it wraps. UniqueName produces the MDX by nesting: the innermost link yields
' the level's unique name plus .AllMembers, and every wrapper feeds its parent's text into
' GetFunctionMdx. Caption walks the same chain through GetParentLevels and renders each function
' as a readable label with GetFunctionTemplate. WithMemberExpression joins the WITH clauses of the
' chain, innermost first. ShortTooltip caches a summary built from these, and CloneSetNewParent
' rebuilds a whole chain on a different level.
Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.AnalysisServices
Imports Microsoft.AnalysisServices.AdomdClient
Imports System.Runtime.InteropServices

Partial Public Class CPLevel
    Inherits CPFunctionMember

    ''' <summary>
    ''' The level every link of a chain stands on; a wrapper copies its parent's level in the
    ''' constructor. When it is Nothing, Caption, UniqueName and WithMemberExpression all return an
    ''' empty string.
    ''' </summary>
    Private mvarLevel As Level
    ''' <summary>
    ''' The one function this link applies to its input set. Nothing means the link adds no
    ''' function, which for a wrapper makes UniqueName return an empty string.
    ''' </summary>
    Private mvarCPInnerFunction As CPInnerFunction
    ''' <summary>
    ''' The link this one wraps, or Nothing for the innermost link. It is set by the wrapping
    ''' constructor and has no setter, so chains are built from the inside out.
    ''' </summary>
    Private mvarParentCPLevel As CPLevel
    ''' <summary>
    ''' Default True; it takes the constructor argument and is copied link by link in
    ''' CloneSetNewParent.
    ''' </summary>
    Public IsAllMember As Boolean = True
    ''' <summary>
    ''' When True, Caption starts from the level's own caption; when False, it starts from the
    ''' dotted form of the level's unique name.
    ''' </summary>
    Public IsShortName As Boolean = True
    ''' <summary>
    ''' Default True, exposed through IsIncluded.
    ''' </summary>
    Private mvarIncluded As Boolean = True
    ''' <summary>
    ''' Default True, exposed through IsVisible.
    ''' </summary>
    Private mvarVisible As Boolean = True

    ''' <summary>
    ''' Creates the innermost link of a chain on the given level, with no function and no parent.
    ''' The tooltip cache is cleared here so that ShortTooltip builds it on first read.
    ''' </summary>
    Public Sub New(ByRef MyLevel As Level, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        mvarLevel = MyLevel
        ' Each link asks the GUID helper for its own identifier rather than taking its parent's.
        mvarObjectID = GarroTix.Strings.GuidHelper.GetGUID(False, True)
        mvarCPInnerFunction = Nothing
        mvarShortTooltip = ""
        mvarParentCPLevel = Nothing
        IsShortName = useShortName
        IsAllMember = useAllMembers
    End Sub

    ''' <summary>
    ''' A level that wraps another computed level: it stands on the same server level and keeps
    ''' the wrapped one as its ParentCPLevel.
    ''' </summary>
    Public Sub New(ByRef MyParentCPLevel As CPLevel, Optional ByVal useAllMembers As Boolean = True, Optional ByVal useShortName As Boolean = True)
        ' Me.New must come first. It reads MyParentCPLevel.Level, so the parent has to be
        ' non-null, and it sets the parent field to Nothing before the next line assigns it.
        Me.New(MyParentCPLevel.Level, useAllMembers, useShortName)
        mvarParentCPLevel = MyParentCPLevel
    End Sub
    Public Property IsIncluded() As Boolean
        Get
            IsIncluded = mvarIncluded
        End Get
        Set(ByVal Value As Boolean)
            mvarIncluded = Value
        End Set
    End Property
    Public Property IsVisible() As Boolean
        Get
            IsVisible = mvarVisible
        End Get
        Set(ByVal Value As Boolean)
            mvarVisible = Value
        End Set
    End Property

    ''' <summary>
    ''' No setter; to move a chain to another level, CloneSetNewParent builds a new chain.
    ''' </summary>
    Public ReadOnly Property Level() As Level
        Get
            Level = mvarLevel
        End Get
    End Property

    Public ReadOnly Property ParentCPLevel() As CPLevel
        Get
            ParentCPLevel = mvarParentCPLevel
        End Get
    End Property

    ''' <summary>
    ''' Can be assigned after construction. UniqueName and Caption pick up the change on their next
    ''' read, but a ShortTooltip that is already cached does not.
    ''' </summary>
    Public Property CPInnerFunction() As CPInnerFunction
        Get
            CPInnerFunction = mvarCPInnerFunction
        End Get
        Set(ByVal Value As CPInnerFunction)
            mvarCPInnerFunction = Value
        End Set
    End Property
    ''' <summary>
    ''' Builds a display label from the level name, then each function of the chain, innermost
    ''' first, in the form " , Name(arguments)", with the arguments taken from GetFunctionTemplate.
    ''' The brackets and the [Measures]. prefix are removed at the end. Setting it throws.
    ''' </summary>
    Public Overrides Property Caption() As String
        Get
            Dim outputString As String = ""
            If mvarLevel Is Nothing Then Return outputString

            ' Innermost link: only its own function, if any, is shown.
            If ParentCPLevel Is Nothing Then
                Dim stuName As String = mvarLevel.UniqueName
                Dim outputStringAllName As String = ""
                outputStringAllName = stuName
                ' Escaped closing brackets ]] are swapped for a marker so that the "].["
                ' replacement cannot split them, and they are restored afterwards. Example:
                ' [Geography].[City] loses its first and last character to give Geography].[City,
                ' which becomes Geography.City.
                outputStringAllName = Replace(outputStringAllName, "]]", "\|€\|€\|€")
                ' Expects a bracketed unique name of at least two characters; Substring(1, Length
                ' - 2) drops exactly the first and last character.
                outputStringAllName = outputStringAllName.Substring(1, outputStringAllName.Length - 2)
                outputStringAllName = Replace(outputStringAllName, "].[", ".")
                outputStringAllName = Replace(outputStringAllName, "\|€\|€\|€", "]]")
                stuName = outputStringAllName

                If IsShortName = False Then
                    outputString = stuName
                Else
                    outputString = mvarLevel.Caption
                End If
                If (Not CPInnerFunction Is Nothing) Then
                    ' Item renders as an indexer after the parenthesised name, e.g.
                    ' (City).Item(3). Any other function is appended, e.g. City , TopCount(10,
                    ' [Measures].[Sales]), which the final cleanup turns into City , TopCount(10,
                    ' Sales).
                    If CPInnerFunction.FunctionName.ToUpper = "ITEM" Then
                        outputString = "(" & outputString & ")" & GetFunctionTemplate(CPInnerFunction)
                    Else
                        outputString = outputString & " , " & CPInnerFunction.FunctionName & "(" & GetFunctionTemplate(CPInnerFunction) & ")"
                    End If
                End If

            Else
                ' Wrapping link: the ancestors come back nearest first, so the loop below runs
                ' backwards to list the innermost function first and this link's own function
                ' last.
                Dim mvarParentCPLevels As CPLevels = GetParentLevels()
                Dim mvarParentCPLevel As CPLevel
                outputString = mvarLevel.Caption

                Dim stuName As String = mvarLevel.UniqueName
                Dim outputStringAllName As String = ""
                outputStringAllName = stuName
                outputStringAllName = Replace(outputStringAllName, "]]", "\|€\|€\|€")
                outputStringAllName = outputStringAllName.Substring(1, outputStringAllName.Length - 2)
                outputStringAllName = Replace(outputStringAllName, "].[", ".")
                outputStringAllName = Replace(outputStringAllName, "\|€\|€\|€", "]]")
                stuName = outputStringAllName

                If IsShortName = False Then
                    outputString = stuName
                Else
                    outputString = mvarLevel.Caption
                End If
                If Not mvarParentCPLevels Is Nothing AndAlso mvarParentCPLevels.Count > 0 Then
                    Dim i As Integer
                    ' Ancestors without a function add nothing. Every function in this branch,
                    ' Item included, uses the " , Name(arguments)" form.
                    For i = mvarParentCPLevels.Count - 1 To 0 Step -1
                        mvarParentCPLevel = mvarParentCPLevels(i)
                        If Not mvarParentCPLevel.CPInnerFunction Is Nothing Then
                            outputString = outputString & " , " & mvarParentCPLevel.CPInnerFunction.FunctionName & "(" & GetFunctionTemplate(mvarParentCPLevel.CPInnerFunction) & ")"
                        End If
                    Next

                End If

                If (Not CPInnerFunction Is Nothing) Then
                    outputString = outputString & " , " & CPInnerFunction.FunctionName & "(" & GetFunctionTemplate(CPInnerFunction) & ")"
                End If

            End If
            ' The cleanup applies to both branches. The [Measures]. prefix is removed first, while
            ' the brackets still mark it, and then every remaining square bracket is dropped,
            ' including those from escaped names.
            If outputString <> "" Then
                outputString = Replace(outputString, "[Measures].", "")
                outputString = Replace(outputString, "[", "")
                outputString = Replace(outputString, "]", "")
            End If

            Return outputString

        End Get
        Set(ByVal Value As String)
            ' Caption is derived from the chain and cannot be assigned.
            Throw New System.Exception("Can't set caption on CPLevel.")
        End Set
    End Property

    ''' <summary>
    ''' Returns the WITH clause text that the chain's functions need. The innermost link gives its
    ''' own function's WithExpression, and each wrapper appends its own after its parent's, so the
    ''' clauses come innermost first. The result is empty when no link has a function or the level
    ''' is Nothing.
    ''' </summary>
    Public Overrides ReadOnly Property WithMemberExpression() As String
        Get
            Dim outputString As String = ""
            Dim innerOutputString As String = ""

            If mvarLevel Is Nothing Then Return outputString

            If ParentCPLevel Is Nothing Then

                If Not CPInnerFunction Is Nothing Then
                    outputString = CPInnerFunction.WithExpression
                End If

            Else
                ' The recursion through ParentCPLevel visits every ancestor; a wrapper without a
                ' function simply passes its parent's text on.
                innerOutputString = ParentCPLevel.WithMemberExpression
                If Not CPInnerFunction Is Nothing Then
                    innerOutputString = innerOutputString & CPInnerFunction.WithExpression
                End If
                If innerOutputString <> "" Then
                    outputString = innerOutputString
                End If

            End If
            Return outputString

        End Get
    End Property

    ''' <summary>
    ''' Produces the MDX set expression by nesting. Example with level [Date].[Year] and a TopCount
    ''' of 10 on [Measures].[Sales]: the innermost link gives [Date].[Year].AllMembers, and
    ''' GetFunctionMdx turns it into TopCount|(|{|[Date].[Year].AllMembers|}|,10,
    ''' [Measures].[Sales]|)|, pipes included. Setting it throws.
    ''' </summary>
    Public Overrides Property UniqueName() As String
        Get
            Dim outputString As String = ""
            Dim innerOutputString As String = ""
            If mvarLevel Is Nothing Then Return outputString
            Dim tempString As String
            If ParentCPLevel Is Nothing Then
                outputString = mvarLevel.UniqueName
                ' The innermost set is the level's .AllMembers, which in MDX also returns
                ' calculated members.
                outputString = outputString & ".AllMembers"
                If (Not CPInnerFunction Is Nothing) AndAlso outputString <> "" Then
                    innerOutputString = GetFunctionMdx(CPInnerFunction, outputString)
                End If
                ' Without a function, innerOutputString stays empty and the plain .AllMembers set
                ' is returned.
                If innerOutputString <> "" Then
                    outputString = innerOutputString
                End If
            Else
                tempString = ""
                ' The parent's expression, which may itself be nested, becomes this link's input.
                ' An empty parent result gives an empty result here as well.
                tempString = ParentCPLevel.UniqueName
                outputString = ""

                If tempString = "" Then Return outputString

                If (Not CPInnerFunction Is Nothing) AndAlso tempString <> "" Then
                    innerOutputString = GetFunctionMdx(CPInnerFunction, tempString)
                End If
                ' Unlike the innermost link, a wrapper without a function returns an empty string
                ' instead of its parent's expression, so every wrapper needs a function for the
                ' chain to produce MDX.
                If innerOutputString <> "" Then
                    outputString = innerOutputString
                End If
            End If

            Return outputString

        End Get
        Set(ByVal Value As String)
            Throw New System.Exception("Set on CPLevel.UniqueName is not supported.")
        End Set
    End Property
    ''' <summary>
    ''' Built once, on the first read while the cache is empty. It combines Caption, the level's
    ''' dimension, hierarchy and name, the function's item name, and UniqueName passed through
    ''' CommonRoutines.OptimizeMdxCommand. Later reads return the cached text even if
    ''' CPInnerFunction or IsShortName has changed.
    ''' </summary>
    Public Overrides ReadOnly Property ShortTooltip() As String
        Get
            If mvarShortTooltip = "" Then
                mvarShortTooltip = mvarShortTooltip & "Name          : " & Caption & vbCrLf
                ' Level.Dimension and Level.Heirarchy are read without checks, so the tooltip
                ' needs a level, unlike Caption, which returns an empty string when the level is
                ' Nothing.
                mvarShortTooltip = mvarShortTooltip & "Dimension   : " & Level.Dimension.Name & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Hierarchy    : " & Level.Heirarchy.Name & vbCrLf
                mvarShortTooltip = mvarShortTooltip & "Level           : " & Level.Name & vbCrLf
                If Not Me.CPInnerFunction Is Nothing Then
                    mvarShortTooltip = mvarShortTooltip & "Type           : " & Me.CPInnerFunction.FunctionItemName & vbCrLf
                End If
                mvarShortTooltip = mvarShortTooltip & "Expression  : " & vbCrLf
                mvarShortTooltip = mvarShortTooltip & CommonRoutines.OptimizeMdxCommand(UniqueName)
                ' Trim strips leading and trailing white space from the assembled text.
                mvarShortTooltip = mvarShortTooltip.Trim()

            End If
            Return mvarShortTooltip
        End Get
    End Property


    ''' <summary>
    ''' Wraps an input set expression in the MDX for one function. The first switch is
    ''' case-insensitive and writes the opening: DDLevel becomes Generate, Isolate becomes Filter,
    ''' Item writes only the braced set, and any other name is written as given. The second switch
    ''' appends the arguments, and a closing |)| is then added. Tokens are separated by pipes, which
    ''' stay in the returned text.
    ''' </summary>
    Private Function GetFunctionMdx(ByRef MyCPInnerFunction As CPInnerFunction, ByVal MyInnerMdx As String) As String
        Dim outputString As String = ""
        Select Case MyCPInnerFunction.FunctionName.ToUpper
            Case "DDLevel".ToUpper
                outputString = outputString & "Generate|(|"
                outputString = outputString & "{|" & MyInnerMdx & "|}|"
            Case "Isolate".ToUpper
                outputString = outputString & "Filter|(|"
                outputString = outputString & "{|" & MyInnerMdx & "|}|"
            Case "Item".ToUpper
                outputString = outputString & "{|" & MyInnerMdx & "|}|"
            Case Else
                outputString = outputString & MyCPInnerFunction.FunctionName & "|(|"
                outputString = outputString & "{|" & MyInnerMdx & "|}|"
        End Select

        ' This switch compares exact names, so arguments are added only when FunctionName has this
        ' casing, while the opening above matches in any casing.
        Select Case MyCPInnerFunction.FunctionName
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ","
                    ' An empty value expression means the numeric value is used instead.
                    ' Converting it to a string can give a comma decimal separator, which is
                    ' changed to a point, so 12,5 becomes 12.5.
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        Dim outputStringParameter As String = ""
                        outputStringParameter = MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                        outputStringParameter = Replace(outputStringParameter, ",", ".")
                        outputString = outputString & outputStringParameter
                    Else
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    outputString = outputString & ", "
                    outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                End If
            ' NonEmpty takes its second argument from the parameter's NonEmpty-specific tuple
            ' expression.
            Case "NonEmpty"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ","
                    outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty
                End If
            Case "Head", "Tail"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ","
                    ' Head and Tail use the value expression or the numeric count, appended
                    ' without the comma-to-point change that TopCount uses.
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            ' Item returns early with the braced input set followed by .Item(index)|, e.g.
            ' {|[Date].[Year].AllMembers|}|.Item(0)|, and no closing |)|.
            Case "Item"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ".Item("
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    outputString = outputString & ")|"
                    Return outputString
                End If
            ' The sort flag is read from the only parameter when there is one, and from the second
            ' when there are two; with more, nothing is added. A DESC value adds POST, which in
            ' MDX places children before their parents.
            Case "Hierarchize"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    Select Case MyCPInnerFunction.FunctionParameters.Count - 1
                        Case 0
                            If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                outputString = outputString & "|, POST"
                            End If
                        Case 1
                            If MyCPInnerFunction.FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                outputString = outputString & "|, POST"
                            End If
                    End Select
                End If
            ' Order takes the first parameter's tuple expression as the sort key, then the
            ' direction from the first or second parameter by the same count rule as Hierarchize.
            Case "Order"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ", "
                    outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                    Select Case MyCPInnerFunction.FunctionParameters.Count - 1
                        Case 0
                            outputString = outputString & "|, " & MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                        Case 1
                            outputString = outputString & "|, " & MyCPInnerFunction.FunctionParameters(1).ParameterValueExpression
                    End Select
                End If
            ' Filter and Isolate, both written as Filter by the opening switch, share these
            ' arguments.
            Case "Filter", "Isolate"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ", "
                    ' For the negating operators, the parameter's members expression is the whole
                    ' condition, and the call is closed and returned here.
                    If MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Or MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or MyCPInnerFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression
                        outputString = outputString & "|)|"
                        Return outputString
                    End If
                    ' Otherwise the condition is the tuple, the operator text from
                    ' GetParameterOperator and the value, e.g. [Measures].[Sales] > 1000, with the
                    ' numeric value's comma changed to a point.
                    outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterTupleExpression
                    outputString = outputString & GetParameterOperator(Me.CPInnerFunction)
                    If MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        Dim outputStringParameter As String = ""
                        outputStringParameter = MyCPInnerFunction.FunctionParameters(0).ParameterValueNumeric
                        outputStringParameter = Replace(outputStringParameter, ",", ".")
                        outputString = outputString & outputStringParameter
                    Else
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            ' DDLevel, opened as Generate, takes as its second argument the part of the members
            ' expression after the first || separator, or the whole expression when there is no
            ' separator.
            Case "DDLevel"
                If Not MyCPInnerFunction.FunctionParameters Is Nothing AndAlso MyCPInnerFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ",|"
                    Dim stItemMember As String = ""
                    Dim tokens As String()
                    tokens = Split(MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression, "||")

                    If tokens.Length > 1 Then
                        stItemMember = tokens(1)
                        outputString = outputString & stItemMember
                    Else
                        outputString = outputString & MyCPInnerFunction.FunctionParameters(0).ParameterMembersExpression
                    End If


                End If
        End Select


        ' Every case except Item with parameters and the negated Filter and Isolate ends here with
        ' the closing parenthesis token.
        outputString = outputString & "|)|"

        Return outputString

    End Function

    ''' <summary>
    ''' Produces the readable argument text that Caption puts inside Name(...), or after the name
    ''' for Item. Names are matched case-sensitively. An unmatched name, or a function whose
    ''' parameters are missing, gives an empty string, except DDLevel, which reads the first
    ''' parameter directly.
    ''' </summary>
    Private Function GetFunctionTemplate(ByRef MyParserFunction As CPInnerFunction) As String
        Dim outputString As String = ""
        Select Case MyParserFunction.FunctionName
            ' Example: a value of 10 and the tuple [Measures].[Sales] give 10, [Measures].[Sales].
            ' Unlike GetFunctionMdx, no comma-to-point change is applied.
            Case "TopCount", "TopPercent", "TopSum", "BottomCount", "BottomPercent", "BottomSum"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    outputString = outputString & ", "
                    outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                End If
            Case "NonEmpty"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ", "
                    outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterTupleExpression_NonEmpty
                End If
            Case "Head", "Tail"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If

            Case "Item"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    outputString = outputString & ".Item("
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                    outputString = outputString & ")"
                End If
            ' Only the word POST is shown. It appears when the relevant parameter, chosen as in
            ' GetFunctionMdx, is DESC, and only when the first parameter has an expression.
            Case "Hierarchize"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If Not MyParserFunction.FunctionParameters(0).ParameterExpression Is Nothing Then
                        Select Case MyParserFunction.FunctionParameters.Count - 1
                            Case 0
                                If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                    outputString = outputString & "POST"
                                End If
                            Case 1
                                If MyParserFunction.FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                    outputString = outputString & "POST"
                                End If
                        End Select
                    End If
                End If
            Case "Order"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    If MyParserFunction.FunctionParameters(0).ParameterExpression <> "" Then
                        Dim tokens As String()
                        ' The item name is cut at the first " -"; when the first part is
                        ' OrderByABC, the key text is just ABC. Example: OrderByABC - x with
                        ' direction ASC gives ABC, ASC. Any other item name shows the parameter
                        ' expression after a comma.
                        tokens = Split(MyParserFunction.FunctionItemName, " -")
                        If Not tokens(0) Is Nothing Then
                            If tokens(0) = "OrderByABC" Then
                                outputString = MyParserFunction.FunctionParameters(0).ParameterExpression
                                outputString = Replace(outputString, ".CurrentMember.Name", "")
                                outputString = Replace(outputString, vbCrLf, "")
                                outputString = "ABC"
                            Else
                                outputString = outputString & ", " & MyParserFunction.FunctionParameters(0).ParameterExpression
                            End If
                        Else
                            outputString = outputString & ", " & MyParserFunction.FunctionParameters(0).ParameterExpression
                        End If
                        ' Direction: BDESC, DESC and ASC are shown as given, and any other value,
                        ' including an empty one, is shown as BASC.
                        Select Case MyParserFunction.FunctionParameters.Count - 1
                            Case 0
                                If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "BDESC" Then
                                    outputString = outputString & ", BDESC"
                                ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "DESC" Then
                                    outputString = outputString & ", DESC"
                                ElseIf MyParserFunction.FunctionParameters(0).ParameterValueExpression = "ASC" Then
                                    outputString = outputString & ", ASC"
                                Else
                                    outputString = outputString & ", BASC"
                                End If
                            Case 1
                                If MyParserFunction.FunctionParameters(1).ParameterValueExpression = "BDESC" Then
                                    outputString = outputString & ", BDESC"
                                ElseIf MyParserFunction.FunctionParameters(1).ParameterValueExpression = "DESC" Then
                                    outputString = outputString & ", DESC"
                                ElseIf MyParserFunction.FunctionParameters(1).ParameterValueExpression = "ASC" Then
                                    outputString = outputString & ", ASC"
                                Else
                                    outputString = outputString & ", BASC"
                                End If

                        End Select
                    End If
                End If
            Case "Filter"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    ' Negated member filter: the captions after the CAPTIONS marker in the
                    ' parameter expression are joined with OR and negated, so
                    ' ...CAPTIONSParis|Rome gives NOT (Paris OR Rome). When the numeric value is
                    ' above the threshold, the members expression is shown in parentheses instead.
                    If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Then
                        Dim stuMembers As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim outputExpression As String = ""
                        Dim tokens As String()
                        tokens = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If tokens.Length > 1 Then
                            outputExpression = tokens(1)
                        End If
                        If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770 Then
                            outputExpression = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                        Else
                            outputExpression = "NOT (" & Replace(outputExpression, "|", " OR ") & ")"
                        End If

                        outputString = outputExpression
                        Return outputString
                    ElseIf MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotIsEmpty Or MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                        Dim OperatorSign As String = "IsEmpty"
                        If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNotNull Then
                            OperatorSign = "null"
                        End If
                        Dim stuMembers As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim outputExpression As String = ""
                        Dim tokens As String()
                        tokens = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        ' Only the text between the first and second CAPTIONS marker is used;
                        ' without a marker, the list is empty.
                        If tokens.Length > 1 Then
                            outputExpression = tokens(1)
                        End If
                        outputExpression = "NOT " & OperatorSign & "(" & Replace(outputExpression, "|", ", ") & ")"
                        outputString = outputExpression
                        Return outputString
                    End If
                    ' Comparison filters read as tuple, operator and value, e.g.
                    ' [Measures].[Sales] > 1000.
                    outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    outputString = outputString & GetParameterOperator(MyParserFunction)
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            Case "Isolate"
                If Not MyParserFunction.FunctionParameters Is Nothing AndAlso MyParserFunction.FunctionParameters.Count > 0 Then
                    ' Isolate mirrors Filter but keeps the captions without NOT, so Paris|Rome
                    ' gives (Paris OR Rome).
                    If MyParserFunction.FunctionParameters(0).ParameterOperator = CPInnerFunction.CPInnerFunctionOperator.OperatorNot Then
                        Dim stuMembers As String = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                        Dim outputExpression As String = ""
                        Dim tokens As String()
                        tokens = Split(MyParserFunction.FunctionParameters(0).ParameterExpression, "CAPTIONS")
                        If tokens.Length > 1 Then
                            outputExpression = tokens(1)
                        End If
                        If MyParserFunction.FunctionParameters(0).ParameterValueNumeric > 77777770 Then
                            outputExpression = "(" & MyParserFunction.FunctionParameters(0).ParameterMembersExpression & ")"
                        Else
                            outputExpression = "(" & Replace(outputExpression, "|", " OR ") & ")"
                        End If

                        outputString = outputExpression
                        Return outputString
                    End If
                    outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterTupleExpression
                    outputString = outputString & GetParameterOperator(MyParserFunction)
                    If MyParserFunction.FunctionParameters(0).ParameterValueExpression = "" Then
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueNumeric
                    Else
                        outputString = outputString & MyParserFunction.FunctionParameters(0).ParameterValueExpression
                    End If
                End If
            ' Reduces a drill-down members expression to a dotted target level. Example:
            ' Descendants([Geo].[Country].&[IT],[Geo].[City], SELF) splits at "],[" and keeps
            ' Geo].[City], SELF). Removing , SELF) and then the brackets leaves Geo.City.
            Case "DDLevel"
                Dim outputExpression As String = ""
                ' The first parameter is read without a check, so DDLevel needs at least one
                ' parameter here.
                outputExpression = MyParserFunction.FunctionParameters(0).ParameterMembersExpression
                If outputExpression.Contains("||") Then
                    Dim tokens As String()
                    tokens = Split(outputExpression, "||")
                    If tokens.Length > 1 Then
                        outputExpression = tokens(1)
                    End If
                End If
                outputExpression = Replace(outputExpression, vbCrLf, "")
                Dim pcTokens As String()
                pcTokens = Split(outputExpression, "],[")

                If pcTokens.Length > 1 Then
                    outputExpression = pcTokens(1)
                    outputExpression = Replace(outputExpression, ", SELF)", "")
                    outputExpression = Replace(outputExpression, "[", "")
                    outputExpression = Replace(outputExpression, "]", "")
                Else
                    ' Without "],[", the Descendants( wrapper is stripped instead, so
                    ' Descendants([Geo].[City], SELF) also gives Geo.City.
                    outputExpression = Replace(outputExpression, "Descendants(", "")
                    outputExpression = Replace(outputExpression, ", SELF)", "")
                    outputExpression = Replace(outputExpression, "[", "")
                    outputExpression = Replace(outputExpression, "]", "")
                End If

                outputString = outputString & outputExpression
        End Select
        Return outputString
    End Function


    ''' <summary>
    ''' Collects the wrapped links from the immediate parent down to the innermost link of the
    ''' chain, excluding this link itself. The result is empty when there is no parent; Caption
    ''' walks it in reverse.
    ''' </summary>
    Private Function GetParentLevels() As CPLevels
        Dim mvarParentCPLevel As CPLevel
        Dim outputObject As New CPLevels
        If ParentCPLevel Is Nothing Then Return outputObject

        mvarParentCPLevel = ParentCPLevel
        Do While Not mvarParentCPLevel Is Nothing
            outputObject.Add(mvarParentCPLevel, True)
            ' The walk stops after the innermost link, whose ParentCPLevel is Nothing.
            If Not mvarParentCPLevel.ParentCPLevel Is Nothing Then
                mvarParentCPLevel = mvarParentCPLevel.ParentCPLevel
            Else
                mvarParentCPLevel = Nothing
            End If
        Loop
        Return outputObject
    End Function

    ''' <summary>
    ''' Maps the first parameter's operator to its MDX comparison text with surrounding spaces.
    ''' Operators not listed, including the negating ones that callers handle before reaching here,
    ''' give an empty string.
    ''' </summary>
    Private Function GetParameterOperator(ByVal MyParserFunction As CPInnerFunction) As String
        Dim outputString As String = ""
        Select Case MyParserFunction.FunctionParameters(0).ParameterOperator
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorDifferent
                outputString = " <> "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorEqual
                outputString = " = "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorLess
                outputString = " < "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorLessOrEqual
                outputString = " <= "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorMore
                outputString = " > "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorMoreOrEqual
                outputString = " >= "
            Case CPInnerFunction.CPInnerFunctionOperator.OperatorNone
                outputString = " none "
        End Select
        Return outputString
    End Function
    ''' <summary>
    ''' Rebuilds the chain that ends at mCP on NewParent. A fresh innermost link is created on the
    ''' new level, then one wrapper per ancestor, each copying the function, display type, flags and
    ''' name from the matching link of the original, so the result has the same depth as mCP.
    ''' </summary>
    Public Function CloneSetNewParent(ByVal mCP As CPLevel, ByVal NewParent As Level) As CPLevel
        Dim mParents As CPLevels
        Dim CloneCPLevel As CPLevel
        Dim tmpCP As CPLevel = Nothing

        Dim tmpLevel As Level = Nothing

        Dim mvarParentCPLevel As CPLevel
        Dim iLevels As Integer = 0
        Do While mCP.Level IsNot Nothing
            If (mCP.Level.GetType Is GetType(Level)) Then
                tmpLevel = mCP.Level
                Exit Do
            End If
            If mCP.Level IsNot Nothing Then
                Continue Do
            Else
                Exit Do
            End If

        Loop

        ' mParents holds mCP first and then its ancestors, so its last entry is the innermost
        ' link, which the loop below copies first.
        mvarParentCPLevel = mCP.ParentCPLevel
        mParents = New CPLevels
        mParents.Add(mCP, True)
        Do While Not mvarParentCPLevel Is Nothing
            iLevels = iLevels + 1
            mParents.Add(mvarParentCPLevel, True)
            mvarParentCPLevel = mvarParentCPLevel.ParentCPLevel
        Loop
        ' The new innermost link starts with default flags; the loop overwrites them from the
        ' original.
        CloneCPLevel = New CPLevel(NewParent, True, True)


        For iL As Integer = mParents.Count - 1 To 0 Step -1
            ' The last entry reuses the link just created, and every earlier entry wraps the
            ' previous clone, so the nesting order matches the original.
            If iL = mParents.Count - 1 Then
            Else
                CloneCPLevel = New CPLevel(CloneCPLevel, True, True)
            End If
            ' Function objects are assigned rather than copied, so the clone and the original
            ' share each CPInnerFunction. A failure while copying one link is swallowed, and the
            ' loop continues with the next.
            Try
                CloneCPLevel.CPInnerFunction = mParents(iL).CPInnerFunction
                CloneCPLevel.DisplayType = mParents(iL).DisplayType
                CloneCPLevel.IsAllMember = mParents(iL).IsAllMember
                CloneCPLevel.IsShortName = mParents(iL).IsShortName
                CloneCPLevel.Name = mParents(iL).Name
            Catch ex As Exception

            End Try

        Next
        Return CloneCPLevel

    End Function

    ''' <summary>
    ''' Resolved through the wrapped Level, so every link of a chain reports the same hierarchy.
    ''' </summary>
    Public Overrides ReadOnly Property Heirarchy As Heirarchy
        Get
            Return Level.Heirarchy
        End Get
    End Property
End Class 'CPLevel
