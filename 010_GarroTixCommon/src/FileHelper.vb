' Wraps whole-file text reads and writes so that failures come back as an ErrorInfo message
' instead of an exception. Reads decode with EncodingUtility.GetDefaultCubePlayerEncoding; writes
' use UTF-8 or a caller-given encoding, and the last overload also takes file options. Every
' method clears ErrorInfo first, so it is empty unless an exception was caught.
Option Explicit On
Option Strict On

Imports System.IO
Imports GarroTix.Orion.Core

Class FileHelper

  Private Const DECLARED_MODULE_NAME = "FileHelper"

  Public Shared Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As String) As String

    ErrorInfo = ""
    ' Stays empty on failure, so only ErrorInfo tells an empty file from a failed read.
    Dim res As String = ""

    Try

      res = File.ReadAllText(Filename, EncodingUtility.GetDefaultCubePlayerEncoding())

    Catch ex As Exception
      ErrorInfo = ex.Message

    End Try

    Return res

  End Function

	Public Shared Function WriteFile(ByVal Filename As String, ByVal FileData As String, ByRef ErrorInfo As String) As Boolean

		ErrorInfo = ""
		Dim wt As StreamWriter = Nothing
		Dim fst As FileStream = Nothing

		Try

			' File.Create truncates any existing file, so old content is lost even if the write
			' then fails.
			fst = File.Create(Filename)

			If fst.CanWrite Then

				' Encoding.UTF8 makes the writer emit a byte order mark before the text.
				wt = New StreamWriter(fst, System.Text.Encoding.UTF8)

				wt.Write(FileData)

			End If

			WriteFile = True
			Exit Function

		Catch ex As Exception
			ErrorInfo = ex.Message
			WriteFile = False
			Exit Function

		Finally
			' Closing the writer first flushes its buffered text into the stream before the stream
			' closes.
			If Not wt Is Nothing Then wt.Close()
			If Not fst Is Nothing Then fst.Close()

		End Try

	End Function
	'----------------------------------------------------------------------------------

	Public Shared Function WriteFile(ByVal Filename As String, ByVal FileData As String, ByVal Encoding As System.Text.Encoding, ByRef ErrorInfo As String) As Boolean

		ErrorInfo = ""
		Dim wt As StreamWriter = Nothing
		Dim fst As FileStream = Nothing

		Try

			fst = File.Create(Filename)

			If fst.CanWrite Then

				wt = New StreamWriter(fst, Encoding)
				wt.Write(FileData)

			End If

			WriteFile = True
			Exit Function

		Catch ex As Exception
			ErrorInfo = ex.Message
			WriteFile = False
			Exit Function

		Finally
			If Not wt Is Nothing Then wt.Close()
			If Not fst Is Nothing Then fst.Close()

		End Try

	End Function
	'----------------------------------------------------------------------------------

	Public Shared Function WriteFile(ByVal Filename As String, ByVal FileData As String, ByVal Encoding As System.Text.Encoding, FileOptions As FileOptions, ByRef ErrorInfo As String) As Boolean

		ErrorInfo = ""
		Dim wt As StreamWriter = Nothing
		Dim fst As FileStream = Nothing

		Try

			' FileData.Length, a character count, serves as the buffer size in bytes.
			fst = File.Create(Filename, FileData.Length, FileOptions)

			If fst.CanWrite Then

				wt = New StreamWriter(fst, Encoding)
				wt.Write(FileData)

			End If

			WriteFile = True
			Exit Function

		Catch ex As Exception
			ErrorInfo = ex.Message
			WriteFile = False
			Exit Function

		Finally
			If Not wt Is Nothing Then wt.Close()
			If Not fst Is Nothing Then fst.Close()

		End Try

	End Function

End Class
