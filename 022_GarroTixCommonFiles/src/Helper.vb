' Reads and writes whole text files through shared methods that report failure in a ByRef error
' object instead of throwing. Each method clears ErrorInfo first, wraps any exception in an
' ApplicationError tagged with the module name, and in Finally closes the reader or writer before
' its stream. A structure with Windows shell file-operation fields is also declared.
Imports GarroTix.Connectors.MSOlap80
Imports GarroTix.Connectors.MSOlap80.ErrorInfo


#Region "Declarations"
Public Class Helper
    Private Const DECLARED_MODULE_NAME As String = "GarroTix.Files.Helper"

#Region "Read the file"
    Public Shared Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As VirtualErrorInfoBase) As String
        Dim FI As System.IO.FileInfo
        Dim FS As System.IO.FileStream
        Dim FR As System.IO.StreamReader
        Dim sRet As String

        ' An empty string is returned on any failure, so callers must check ErrorInfo to tell a
        ' failed read from an empty file.
        sRet = ""
        ErrorInfo = Nothing
        FR = Nothing
        FS = Nothing

        Try
            FI = New System.IO.FileInfo(Filename)
            FS = FI.OpenRead()
            ' If the stream cannot be read, no error is set and "" is returned.
            If FS.CanRead Then
                FR = New System.IO.StreamReader(FS)
                sRet = FR.ReadToEnd()
            End If
        Catch ex As Exception
            ErrorInfo = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Error, ex, DECLARED_MODULE_NAME)
        Finally
            If FR IsNot Nothing Then
                FR.Close()
            End If

            If FS IsNot Nothing Then
                FS.Close()
            End If
        End Try

        Return sRet
    End Function
#End Region

#Region "Write the file"
    Public Shared Function WriteFile(ByVal Filename As String, ByVal FileData As String, ByRef ErrorInfo As VirtualErrorInfoBase) As Boolean
        Dim SW As System.IO.StreamWriter = Nothing
        Dim FS As System.IO.FileStream = Nothing
        Dim bRet As Boolean

        ErrorInfo = Nothing

        Try
            ' File.Create truncates an existing file or creates a new one.
            FS = System.IO.File.Create(Filename)
            If FS.CanWrite Then
                SW = New System.IO.StreamWriter(FS)
                SW.Write(FileData)
            End If

            ' True is set even when CanWrite is false and nothing was written.
            bRet = True
        Catch ex As Exception
            ErrorInfo = New ApplicationError(ErrorTypeEnum.System, ErrorSeverityEnum.Error, ex, DECLARED_MODULE_NAME)
            bRet = False
        Finally
            ' The writer must close before the stream, because closing it flushes buffered text
            ' into the file.
            If SW IsNot Nothing Then
                SW.Close()
            End If

            If FS IsNot Nothing Then
                FS.Close()
            End If
        End Try

        Return bRet
    End Function
#End Region

End Class

#End Region

#Region "Windows technology"
Friend Structure SHFILEOPSTRUCT
    Dim hwnd As Integer
    Dim wFunc As Integer
    Dim pFrom As String
    Dim pTo As String
    Dim fFlags As Short
    Dim fAnyOperationsAborted As Boolean
    Dim hNameMappings As Integer
    Dim lpszProgressTitle As String
End Structure

#End Region
