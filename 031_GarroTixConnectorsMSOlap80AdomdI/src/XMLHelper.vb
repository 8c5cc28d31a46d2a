' Provides stateless helpers for reading this connector's XML files. They decode the five
' predefined XML entities, pick an encoding name by searching the text, and read a file into a
' string while reporting failures through a ByRef error object. They also turn attribute and
' element content into strings, integers, parser object kinds and a Server.CPInnerFunction with
' its parameters. All methods are Shared and the class has no fields, so the methods can be called
' in any order. File errors come back in ErrorInfo, while conversion errors in the value readers
' are not caught and reach the caller.
Imports System.Xml
Imports System.IO
Imports System.Windows.Forms

''' <summary>
''' Holds only Shared methods and no fields, so there is nothing to create or set up before calling
''' them.
''' </summary>
Public Class XMLHelper

    ''' <summary>
    ''' Turns the five predefined XML entities back into their characters with one Replace pass per
    ''' entity, each pass working on the result of the one before. Numeric character references such
    ''' as &amp;#60; are not decoded and come back unchanged. Because passes are chained, the order
    ''' of the lines decides how escapes nested inside other escapes come out.
    ''' </summary>
    Public Shared Function Xml2String(ByVal XMLString As String) As String
        Dim s As String = XMLString
        s = Replace(s, "&quot;", Chr(34))
        s = Replace(s, "&apos;", "'")
        s = Replace(s, "&gt;", ">")
        s = Replace(s, "&lt;", "<")
        ' &amp; is decoded last so that an escaped entity stays escaped one level. For example
        ' "&amp;lt;" becomes "&lt;", not "<". Decoding it first would turn it into "<".
        s = Replace(s, "&amp;", "&")
        Return s
    End Function

    ''' <summary>
    ''' Returns the first name in this fixed list that occurs anywhere in the text, comparing both
    ''' sides in upper case. The order of the list decides, not the position in the text. For
    ''' example, &lt;?xml version="1.0" encoding="iso-8859-1"?&gt; upper-cases to a string holding
    ''' ISO-8859-1 at index 30 and gives "ISO-8859-1", unless a name earlier in the list, such as
    ''' UTF-8, also appears somewhere else in the text.
    ''' </summary>
    Public Shared Function GetEncoding(ByVal XMLString As String) As String
        ' UTF-16 is tested before UTF-8, so a text that mentions both names returns UTF-16
        ' whatever the declaration says.
        If XMLString.ToUpper.IndexOf("UTF-16".ToUpper) > 0 Then Return "UTF-16"
        If XMLString.ToUpper.IndexOf("UTF-8".ToUpper) > 0 Then Return "UTF-8"
        If XMLString.ToUpper.IndexOf("Windows-1250".ToUpper) > 0 Then Return "Windows-1250"
        If XMLString.ToUpper.IndexOf("Windows-1252".ToUpper) > 0 Then Return "Windows-1252"
        If XMLString.ToUpper.IndexOf("ISO-10646-UCS-2".ToUpper) > 0 Then Return "ISO-10646-UCS-2"
        If XMLString.ToUpper.IndexOf("ISO-10646-UCS-4".ToUpper) > 0 Then Return "ISO-10646-UCS-4"
        ' ISO-8859-1 is tested before the other ISO-8859 names, so a text naming two of them
        ' returns the lower-numbered one.
        If XMLString.ToUpper.IndexOf("ISO-8859-1".ToUpper) > 0 Then Return "ISO-8859-1"
        If XMLString.ToUpper.IndexOf("ISO-8859-2".ToUpper) > 0 Then Return "ISO-8859-2"
        If XMLString.ToUpper.IndexOf("ISO-8859-3".ToUpper) > 0 Then Return "ISO-8859-3"
        If XMLString.ToUpper.IndexOf("ISO-8859-4".ToUpper) > 0 Then Return "ISO-8859-4"
        If XMLString.ToUpper.IndexOf("ISO-8859-5".ToUpper) > 0 Then Return "ISO-8859-5"
        If XMLString.ToUpper.IndexOf("ISO-8859-6".ToUpper) > 0 Then Return "ISO-8859-6"
        If XMLString.ToUpper.IndexOf("ISO-8859-7".ToUpper) > 0 Then Return "ISO-8859-7"
        If XMLString.ToUpper.IndexOf("ISO-8859-8".ToUpper) > 0 Then Return "ISO-8859-8"
        If XMLString.ToUpper.IndexOf("ISO-8859-9".ToUpper) > 0 Then Return "ISO-8859-9"
        If XMLString.ToUpper.IndexOf("ISO-2022-JP".ToUpper) > 0 Then Return "ISO-2022-JP"
        If XMLString.ToUpper.IndexOf("Shift_JIS".ToUpper) > 0 Then Return "Shift_JIS"
        If XMLString.ToUpper.IndexOf("EUC-JP".ToUpper) > 0 Then Return "EUC-JP"
        ' Fallback when none of the listed names occurs, which includes an empty string.
        Return "UTF-16"
    End Function

    ''' <summary>
    ''' Delegates the whole read, encoding choice included, to EncodingUtility.ReadFile. On success
    ''' ErrorInfo is left exactly as the caller passed it in, so callers that reuse one error
    ''' variable should clear it first. On any exception ErrorInfo is replaced and the result is
    ''' Nothing.
    ''' </summary>
    Public Shared Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As ErrorInfo.VirtualErrorInfoBase) As String
        Dim s As String = Nothing
        Try
            s = GarroTix.Orion.Core.EncodingUtility.ReadFile(Filename)
        Catch ex As Exception
            ' Wraps the caught exception in a high-severity ApplicationError. The last argument is
            ' a fixed source label, the same text ReadFile_TEST uses, so errors from both readers
            ' carry the same origin.
            ErrorInfo = New Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ApplicationError, _
            Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.HighError, ex, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")
        End Try
        Return s
    End Function

    ''' <summary>
    ''' Opens and reads the file itself, then takes the text from ReadFile and shows it in a message
    ''' box before returning it. ErrorInfo is cleared first, so on return it holds either an
    ''' exception caught here or one set by the nested ReadFile call.
    ''' </summary>
    Public Shared Function ReadFile_TEST(ByVal Filename As String, ByRef ErrorInfo As ErrorInfo.VirtualErrorInfoBase) As String
        ErrorInfo = Nothing

        Dim MyFileInfo As FileInfo
        Dim MyFileStream As FileStream = Nothing
        Dim MyStreamReader As StreamReader = Nothing
        ' Starts as an empty string, so an unreadable stream or an exception raised before any
        ' read gives "" rather than Nothing.
        Dim s As String = ""
        '-----------------------------------------------------------------------
        Try
            'create file information and file stream 
            MyFileInfo = New FileInfo(Filename)
            ' OpenRead throws for a missing file or a denied path, and the Catch below turns that
            ' exception into ErrorInfo.
            MyFileStream = MyFileInfo.OpenRead
            If MyFileStream.CanRead = True Then
                ' The flag is set to False here, so the Else branch near the end does the read.
                ' The first branch would instead take the encoding name from the XML declaration
                ' on the file's first line.
                Dim UseNewAlgorithm As Boolean = False
                If UseNewAlgorithm = True Then
                    'read first line from file
                    MyStreamReader = New StreamReader(MyFileStream, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                    ' Reads only the declaration line, decoded with the default player encoding.
                    Dim MyLine As String = MyStreamReader.ReadLine()
                    'define needed variables
                    Dim EncodingString As String
                    Dim arrEncodingParts() As String
                    Dim arrEncodingArray() As String
                    Dim EncodingName As String = ""

                    'analyze first line
                    '<?xml version="1.0" encoding="ISO-8859-1"?>
                    arrEncodingParts = Split(MyLine, "encoding=")
                    If arrEncodingParts.Length >= 2 Then
                        EncodingString = arrEncodingParts(1)
                        If EncodingString.Length > 2 AndAlso EncodingString.Contains("""") = True Then
                            ' For the line shown above, EncodingString is "ISO-8859-1"?>.
                            ' Splitting it on the double quote gives three parts: an empty one,
                            ' ISO-8859-1 and ?>. Index 1 is therefore the name, and the length
                            ' test needs at least three parts.
                            arrEncodingArray = Split(EncodingString, """")
                            If arrEncodingArray.Length > 2 Then
                                EncodingName = arrEncodingArray(1)
                                ' The reader has already consumed the first line, so both objects
                                ' are closed and the file is reopened to read from the start with
                                ' the declared encoding.
                                If MyStreamReader IsNot Nothing Then
                                    MyStreamReader.Close()
                                    MyStreamReader.Dispose()
                                End If
                                If MyFileStream IsNot Nothing Then
                                    MyFileStream.Close()
                                    MyFileStream.Dispose()
                                End If
                                If MyFileStream IsNot Nothing Then MyFileStream = Nothing
                                If MyStreamReader IsNot Nothing Then MyStreamReader = Nothing

                                MyFileInfo = New FileInfo(Filename)
                                MyFileStream = MyFileInfo.OpenRead
                                ' Encoding.GetEncoding throws for a name it does not know, and the
                                ' Catch below reports that through ErrorInfo.
                                MyStreamReader = New StreamReader(MyFileStream, System.Text.Encoding.GetEncoding(EncodingName))
                                s = MyStreamReader.ReadToEnd()
                            Else
                                ' Fewer than three quote-separated parts, so no name was found:
                                ' reopen and read the whole file with the default player encoding.
                                If MyStreamReader IsNot Nothing Then MyStreamReader.Close()
                                If MyFileStream IsNot Nothing Then MyFileStream.Close()
                                If MyFileStream IsNot Nothing Then MyFileStream = Nothing
                                If MyStreamReader IsNot Nothing Then MyStreamReader = Nothing

                                MyFileInfo = New FileInfo(Filename)
                                MyFileStream = MyFileInfo.OpenRead
                                MyStreamReader = New StreamReader(MyFileStream, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                                s = MyStreamReader.ReadToEnd()
                            End If
                        Else
                            ' Text after encoding= is too short or has no double quote: fall back
                            ' to the default player encoding for the whole file.
                            If MyStreamReader IsNot Nothing Then MyStreamReader.Close()
                            If MyFileStream IsNot Nothing Then MyFileStream.Close()
                            If MyFileStream IsNot Nothing Then MyFileStream = Nothing
                            If MyStreamReader IsNot Nothing Then MyStreamReader = Nothing

                            MyFileInfo = New FileInfo(Filename)
                            MyFileStream = MyFileInfo.OpenRead
                            MyStreamReader = New StreamReader(MyFileStream, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                            s = MyStreamReader.ReadToEnd()
                        End If
                    Else
                        ' No encoding= on the first line: the whole file is read again with the
                        ' default player encoding.
                        If MyStreamReader IsNot Nothing Then MyStreamReader.Close()
                        If MyFileStream IsNot Nothing Then MyFileStream.Close()
                        If MyFileStream IsNot Nothing Then MyFileStream = Nothing
                        If MyStreamReader IsNot Nothing Then MyStreamReader = Nothing

                        MyFileInfo = New FileInfo(Filename)
                        MyFileStream = MyFileInfo.OpenRead
                        MyStreamReader = New StreamReader(MyFileStream, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                        s = MyStreamReader.ReadToEnd()
                    End If
                Else
                    ' The True argument lets the reader detect a byte order mark and choose UTF-8,
                    ' UTF-16 or UTF-32 from it. Without a mark it reads as UTF-8.
                    MyStreamReader = New StreamReader(MyFileStream, True)
                    s = MyStreamReader.ReadToEnd()
                    ' The text read above is replaced by ReadFile's result. If ReadFile fails, s
                    ' becomes Nothing and ErrorInfo holds that error.
                    s = ReadFile(Filename, ErrorInfo)
                End If
                ' Blocks until OK is pressed. It is not reached when the stream cannot be read or
                ' when an exception was thrown earlier in the Try.
                MessageBox.Show(s, "CubePlayer", MessageBoxButtons.OK)
            End If
        Catch MyException As Exception
            ErrorInfo = New Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError(Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.ApplicationError, _
            Global.GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.HighError, MyException, "GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Solution")
        Finally
            ' Runs on both success and exception and closes whatever was opened last. Closing a
            ' reader also closes its stream, and closing that stream a second time raises no
            ' error.
            If MyStreamReader IsNot Nothing Then MyStreamReader.Close()
            If MyFileStream IsNot Nothing Then MyFileStream.Close()
        End Try
        '-----------------------------------------------------------------------
        MyFileInfo = Nothing
        If MyFileStream IsNot Nothing Then MyFileStream = Nothing
        If MyStreamReader IsNot Nothing Then MyStreamReader = Nothing
        Return s
    End Function

    ''' <summary>
    ''' Returns the attribute's value unchanged unless it is empty or only whitespace, which both
    ''' give String.Empty. For example "  a " comes back as "  a ", not trimmed. The attribute
    ''' itself must not be Nothing, or reading Value throws.
    ''' </summary>
    Public Shared Function GetStringValue(ByRef MyAttribute As XmlAttribute) As String
        'check empty string
        If String.IsNullOrEmpty(MyAttribute.Value) = True Then Return String.Empty
        If MyAttribute.Value.Trim.Equals(String.Empty) = True Then Return String.Empty
        Return MyAttribute.Value
    End Function

    ''' <summary>
    ''' Blank or whitespace-only values give 0. Any other text goes through CInt, which rounds a
    ''' fraction to the nearest even integer ("2.5" gives 2, "3.5" gives 4). CInt throws
    ''' InvalidCastException for text that is not a number, and the exception is not caught here.
    ''' </summary>
    Public Shared Function GetIntegerValue(ByRef MyAttribute As XmlAttribute) As Integer
        'check empty string
        If String.IsNullOrEmpty(MyAttribute.Value) = True Then Return 0
        If MyAttribute.Value.Trim.Equals(String.Empty) = True Then Return 0
        Return CInt(MyAttribute.Value)
    End Function

    ''' <summary>
    ''' Maps the attribute text to a parser object kind by an exact, case-sensitive match. Blank
    ''' text, "Undefined" and any unlisted name all give -1 through the enum return type. For
    ''' example, "Level" gives ParserObjectEnum.Level, while "level" or " Level" give -1 because the
    ''' value is not trimmed before matching.
    ''' </summary>
    Public Shared Function GetOlapTypeValue(ByRef MyAttribute As XmlAttribute) As Parser.ParserObjectEnum
        'check empty string
        If String.IsNullOrEmpty(MyAttribute.Value) = True Then Return -1
        If MyAttribute.Value.Trim.Equals(String.Empty) = True Then Return -1

        Dim MyString As String = MyAttribute.Value
        Select Case MyString
            Case "Undefined" : Return -1
            Case "Dimension" : Return Parser.ParserObjectEnum.Dimension
            Case "Hierarchy" : Return Parser.ParserObjectEnum.Hierarchy
            Case "Level" : Return Parser.ParserObjectEnum.Level
            Case "Measure" : Return Parser.ParserObjectEnum.Measure
            Case "Member" : Return Parser.ParserObjectEnum.Member
            Case "CPMember" : Return Parser.ParserObjectEnum.CPMember
            Case "CPLevel" : Return Parser.ParserObjectEnum.CPLevel
            Case "KPIMember" : Return Parser.ParserObjectEnum.KPIMember
            Case "ChildMember" : Return Parser.ParserObjectEnum.ChildMember
            Case "LocalCalculatedMember" : Return Parser.ParserObjectEnum.LocalCalculatedMember
            Case "NamedSet" : Return Parser.ParserObjectEnum.NamedSet
            Case "MemberProperty" : Return Parser.ParserObjectEnum.MemberProperty
            Case "MeasureGroup" : Return Parser.ParserObjectEnum.MeasureGroup
            Case "LocalCalculatedSet" : Return Parser.ParserObjectEnum.LocalCalculatedSet
            Case "RangeMember" : Return Parser.ParserObjectEnum.RangeMember
            Case "TimeMember" : Return Parser.ParserObjectEnum.TimeMember
            Case Else : Return -1
        End Select
    End Function

    ''' <summary>
    ''' Builds a CPInnerFunction from the child elements of MyElement, matched by name. Unknown
    ''' names are skipped, and a repeated name overwrites the earlier value. A value is read only
    ''' when the element's first child is a CDATA section, so an element holding plain text leaves
    ''' the property as the new object had it. An empty element gets the default written beside it.
    ''' Exceptions from XmlConvert are not caught here.
    ''' </summary>
    Public Shared Function GetInnerFunction(ByRef MyElement As XmlNode) As Server.CPInnerFunction
        'create cpinnerfunction
        Dim MyInnerFunction As New Server.CPInnerFunction
        ' Every child must be an element: For Each casts each node to XmlElement, so a comment or
        ' whitespace node among the children makes the cast throw.
        For Each MyElementSub As XmlElement In MyElement.ChildNodes
            Select Case MyElementSub.Name
                Case "FunctionIsLocal"
                    ' For <FunctionIsLocal><![CDATA[true]]></FunctionIsLocal> the first child is
                    ' CDATA and the property becomes True. With no children it is set to False.
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionIsLocal = False
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionIsLocal = False
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        ' XmlConvert.ToBoolean accepts only true, false, 1 and 0, with optional
                        ' surrounding whitespace. "True" in capitals throws FormatException, which
                        ' leaves this method.
                        MyInnerFunction.FunctionIsLocal = XmlConvert.ToBoolean(MyCData.Value)
                    End If
                Case "FunctionItemName"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionItemName = ""
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionItemName = ""
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.FunctionItemName = MyCData.Value
                    End If
                Case "FunctionName"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionName = ""
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionName = ""
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.FunctionName = MyCData.Value
                    End If
                Case "FunctionStandardOrder"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionStandardOrder = False
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionStandardOrder = False
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.FunctionStandardOrder = XmlConvert.ToBoolean(MyCData.Value)
                    End If
                Case "FunctionExpression"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionExpression = ""
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionExpression = ""
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.FunctionExpression = MyCData.Value
                    End If
                ' The element name FunctionWithExpression fills the property WithExpression, so
                ' the XML name and the property name differ.
                Case "FunctionWithExpression"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.WithExpression = ""
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.WithExpression = ""
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.WithExpression = MyCData.Value
                    End If
                Case "FunctionHelperExpression"
                    If MyElementSub.ChildNodes Is Nothing Then MyInnerFunction.FunctionHelperExpression = ""
                    If MyElementSub.ChildNodes.Count <= 0 Then MyInnerFunction.FunctionHelperExpression = ""
                    If MyElementSub.ChildNodes.Count > 0 AndAlso MyElementSub.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                        Dim MyCData As XmlCDataSection = MyElementSub.ChildNodes(0)
                        MyInnerFunction.FunctionHelperExpression = MyCData.Value
                    End If
                ' Each child element of this list that has at least one child becomes one
                ' parameter, appended to FunctionParameters in document order. An empty child
                ' element is skipped and adds nothing.
                Case "QueryAxisFunctionParameters"
                    If (MyElementSub.ChildNodes IsNot Nothing) AndAlso (MyElementSub.ChildNodes.Count > 0) Then
                        For Each MyElementSubSub As XmlElement In MyElementSub.ChildNodes
                            If (MyElementSubSub.ChildNodes IsNot Nothing) AndAlso (MyElementSubSub.ChildNodes.Count > 0) Then
                                Dim MyParameter As New Server.CPInnerFunctionParameter

                                ' Parameter properties follow the same rules as the function's
                                ' own: match by name, read only when the first child is CDATA,
                                ' ignore unknown names.
                                For Each MyProperty As XmlElement In MyElementSubSub.ChildNodes
                                    Select Case MyProperty.Name
                                        Case "ParameterExpressionConnector"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalAnd
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalAnd
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                Dim MyPart As String = MyCData.Value
                                                ' Accepts either the digit codes 0 to 4 or the
                                                ' ToString text of the matching
                                                ' Parser.ParserParameterExpressionConnector member,
                                                ' so "1" and the LogicalOr text both give LogicalOr.
                                                ' Any other text, such as "or", gives LogicalAnd, as
                                                ' does an empty element.
                                                If MyPart = "0" Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalAnd
                                                ElseIf MyPart = "1" Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalOr
                                                ElseIf MyPart = "2" Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalXor
                                                ElseIf MyPart = "3" Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.OperatorIncrement
                                                ElseIf MyPart = "4" Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.OperatorDecrement
                                                ElseIf MyPart = Parser.ParserParameterExpressionConnector.LogicalAnd.ToString Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalAnd
                                                ElseIf MyPart = Parser.ParserParameterExpressionConnector.LogicalOr.ToString Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalOr
                                                ElseIf MyPart = Parser.ParserParameterExpressionConnector.LogicalXor.ToString Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalXor
                                                ElseIf MyPart = Parser.ParserParameterExpressionConnector.OperatorIncrement.ToString Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.OperatorIncrement
                                                ElseIf MyPart = Parser.ParserParameterExpressionConnector.OperatorDecrement.ToString Then
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.OperatorDecrement
                                                Else
                                                    MyParameter.ParameterExpressionConnector = Server.CPInnerFunction.CPInnerFunctionConnector.LogicalAnd
                                                End If
                                            End If
                                        Case "ParameterExpression"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterExpression = ""
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterExpression = ""
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                MyParameter.ParameterExpression = MyCData.Value
                                            End If
                                        Case "ParameterMembersExpression"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterMembersExpression = ""
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterMembersExpression = ""
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                MyParameter.ParameterMembersExpression = MyCData.Value
                                            End If
                                        Case "ParameterIsNumeric"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterIsNumeric = False
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterIsNumeric = False
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                ' Same boolean rules as FunctionIsLocal: only true,
                                                ' false, 1 or 0 is accepted, and anything else
                                                ' throws.
                                                MyParameter.ParameterIsNumeric = XmlConvert.ToBoolean(MyCData.Value)
                                            End If
                                        Case "ParameterOperator"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Equal
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Equal
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                Dim MyPart As String = MyCData.Value
                                                ' Digits 0 to 9 map to the ten operators listed.
                                                ' Matching by ToString text covers only the seven
                                                ' from Equal to Containing, so Like, IsNullOrEmpty
                                                ' and IsNotNullOrEmpty can be chosen only with 7, 8
                                                ' and 9. Any other text gives Equal. For example,
                                                ' "4" and the SmallerEqual text both give
                                                ' SmallerEqual.
                                                If MyPart = "0" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Equal
                                                ElseIf MyPart = "1" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.NotEqual
                                                ElseIf MyPart = "2" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Smaller
                                                ElseIf MyPart = "3" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Greater
                                                ElseIf MyPart = "4" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.SmallerEqual
                                                ElseIf MyPart = "5" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.GreaterEqual
                                                ElseIf MyPart = "6" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Containing
                                                ElseIf MyPart = "7" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.[Like]
                                                ElseIf MyPart = "8" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.IsNullOrEmpty
                                                ElseIf MyPart = "9" Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.IsNotNullOrEmpty
                                                ElseIf MyPart = Parser.ParserParameterOperator.Equal.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Equal
                                                ElseIf MyPart = Parser.ParserParameterOperator.NotEqual.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.NotEqual
                                                ElseIf MyPart = Parser.ParserParameterOperator.Smaller.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Smaller
                                                ElseIf MyPart = Parser.ParserParameterOperator.Greater.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Greater
                                                ElseIf MyPart = Parser.ParserParameterOperator.SmallerEqual.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.SmallerEqual
                                                ElseIf MyPart = Parser.ParserParameterOperator.GreaterEqual.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.GreaterEqual
                                                ElseIf MyPart = Parser.ParserParameterOperator.Containing.ToString Then
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Containing
                                                Else
                                                    MyParameter.ParameterOperator = Server.CPInnerFunction.CPInnerFunctionOperator.Equal
                                                End If
                                            End If
                                        Case "ParameterValueNumeric"
                                            ' An empty element gives 0.
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterValueNumeric = 0
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterValueNumeric = 0
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                MyParameter.ParameterValueNumeric = XmlConvert.ToDouble(MyCData.Value)
                                            End If
                                        Case "ParameterValueExpression"
                                            If MyProperty.ChildNodes Is Nothing Then MyParameter.ParameterValueExpression = ""
                                            If MyProperty.ChildNodes.Count <= 0 Then MyParameter.ParameterValueExpression = ""
                                            If MyProperty.ChildNodes.Count > 0 AndAlso MyProperty.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                Dim MyCData As XmlCDataSection = MyProperty.ChildNodes(0)
                                                MyParameter.ParameterValueExpression = MyCData.Value
                                            End If
                                    End Select
                                Next
                                ' The parameter is added even when none of its child names
                                ' matched, in which case it keeps the values its constructor gave
                                ' it.
                                If MyParameter IsNot Nothing Then MyInnerFunction.FunctionParameters.Add(MyParameter)
                            End If
                        Next
                    End If
            End Select
        Next
        'exit
        Return MyInnerFunction
    End Function

End Class
