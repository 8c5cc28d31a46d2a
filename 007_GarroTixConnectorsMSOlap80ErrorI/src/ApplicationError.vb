Imports System.Net
Imports System.Text

''' <summary>
''' The error record the parts create. Each constructor hands straight on to the base, so the
''' base's frame offsets still find the procedure that created the record.
''' </summary>
Public Class ApplicationError
    Inherits VirtualErrorInfoBase

    Public Sub New(ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Number As Integer, ByVal Description As String, ByVal ModuleName As String, ByVal Source As String)
        MyBase.New(Type, Severity, Number, Description, ModuleName, Source)
    End Sub

    Public Sub New(ByVal ApplicationName As String, ByVal Username As String, ByVal WorkstationName As String, ByVal UserID As String, _
        ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Number As Integer, _
        ByVal Description As String, ByVal ModuleName As String, ByVal Source As String)
        MyBase.New(ApplicationName, Username, WorkstationName, UserID, Type, Severity, Number, Description, ModuleName, Source)
    End Sub

    Public Sub New(ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Exception As Exception, ByVal ModuleName As String)
        MyBase.New(Type, Severity, Exception, ModuleName)
    End Sub

    Public Sub New(ByVal ApplicationName As String, ByVal Username As String, ByVal WorkstationName As String, ByVal UserID As String, _
        ByVal Type As ErrorTypeEnum, ByVal Severity As ErrorSeverityEnum, ByVal Exception As Exception, ByVal ModuleName As String)
        MyBase.New(ApplicationName, Username, WorkstationName, UserID, Type, Severity, Exception, ModuleName)
    End Sub

    ' Field names and values in the order all three formats write them.
    Private Function Fields() As String(,)
        Return New String(,) { _
            {"DateTime", Me.DateTime.ToString("yyyy-MM-dd HH:mm:ss")}, {"ApplicationName", ApplicationName}, _
            {"Username", Username}, {"WorkstationName", WorkstationName}, {"UserID", UserID}, _
            {"Type", Type.ToString}, {"Severity", Severity.ToString}, {"Number", Number.ToString}, _
            {"Description", Description}, {"Source", Source}, {"ModuleName", ModuleName}, _
            {"ProcedureName", ProcedureName}, {"StackTrace", StackTrace}}
    End Function

    ''' <summary>
    ''' One "Name: value" line a field. For a file, where records are appended one after another,
    ''' a separator line closes the record.
    ''' </summary>
    Public Overrides Function ToText(ByVal LogTarget As ErrorLogTargetEnum) As String
        Dim data As New StringBuilder
        Dim values As String(,) = Fields()
        For index As Integer = 0 To values.GetUpperBound(0)
            data.Append(values(index, 0)).Append(": ").Append(values(index, 1)).Append(ControlChars.CrLf)
        Next
        If LogTarget = ErrorLogTargetEnum.File Then data.Append(New String("-"c, 60)).Append(ControlChars.CrLf)
        Return data.ToString
    End Function

    ''' <summary>
    ''' One Error element with a child element a field.
    ''' </summary>
    Public Overrides Function ToXML() As String
        Dim element As New XElement("Error")
        Dim values As String(,) = Fields()
        For index As Integer = 0 To values.GetUpperBound(0)
            element.Add(New XElement(values(index, 0), values(index, 1)))
        Next
        Return element.ToString & ControlChars.CrLf
    End Function

    ''' <summary>
    ''' One table a record, a row a field, with the values HTML-encoded.
    ''' </summary>
    Public Overrides Function ToHtml() As String
        Dim data As New StringBuilder("<table class=""error"">")
        Dim values As String(,) = Fields()
        For index As Integer = 0 To values.GetUpperBound(0)
            data.Append("<tr><th>").Append(values(index, 0)).Append("</th><td>") _
                .Append(WebUtility.HtmlEncode(values(index, 1))).Append("</td></tr>")
        Next
        Return data.Append("</table>").Append(ControlChars.CrLf).ToString
    End Function

    ''' <summary>
    ''' The record keeps no live references, so it is itself what the queue stores.
    ''' </summary>
    Public Overrides Function ToStructure() As IErrorInfoBase
        Return Me
    End Function
End Class
