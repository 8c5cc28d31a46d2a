' Shared helpers that reformat an MDX command string for display. Both functions turn "|" into
' CR/LF, turn tabs into three spaces, collapse blank lines, drop spaces that follow a line break,
' and trim the ends. OptimizeMdxCommand1 also adds a line break after each parenthesis and brace.
' Any exception is caught, and the function returns whatever text had been built up to that point.
Option Strict On
Option Explicit On
Imports Microsoft.VisualBasic
Imports System

Friend Class CommonRoutines

    ''' <summary>
    ''' Returns "" for Nothing, and returns an empty input unchanged.
    ''' </summary>
    Public Shared Function OptimizeMdxCommand(ByVal InputString As String) As String
        Dim mvarCounter As Integer
        Dim mvarResult As String = String.Empty

        If InputString Is Nothing Then Return mvarResult
        Try
            mvarResult = InputString
            'Clean-Up Carriage Return/Line Feed characters to make it more user friendly for display - Should be done only with MDX queries 
            If mvarResult.Length > 0 Then
                ' "|" is treated as a line-break marker in the input.
                mvarResult = Replace(mvarResult, "|", Chr(13) & Chr(10))
                mvarResult = Replace(mvarResult, Chr(9), "   ")
                mvarResult = mvarResult.Trim
                Do While True
                    ' Replace makes one non-overlapping pass, so it repeats until no double break
                    ' is left; for example, three CR/LFs in a row become two after one pass and
                    ' one after the second.
                    mvarCounter = InStr(1, mvarResult, Chr(13) & Chr(10) & Chr(13) & Chr(10), CompareMethod.Text)
                    If mvarCounter > 0 Then
                        mvarResult = Replace(mvarResult, Chr(13) & Chr(10) & Chr(13) & Chr(10), Chr(13) & Chr(10))
                        ' Trim also removes leading and trailing CR/LF and spaces, so the ends are
                        ' cleaned on every pass.
                        mvarResult = mvarResult.Trim
                    Else
                        Exit Do
                    End If
                Loop
                'Remove <CR/LF><Space>
                Do While True
                    ' Each pass removes only one space after each break, so a line indented by
                    ' three spaces needs three passes before the loop exits.
                    mvarCounter = InStr(1, mvarResult, Chr(13) & Chr(10) & " ", CompareMethod.Text)
                    If mvarCounter > 0 Then
                        mvarResult = Replace(mvarResult, Chr(13) & Chr(10) & " ", Chr(13) & Chr(10))
                        mvarResult = mvarResult.Trim
                    Else
                        Exit Do
                    End If
                Loop
                ' Removes one leading and one trailing CR/LF, if any are still there after
                ' trimming.
                If Left(mvarResult, vbCrLf.Length) = Chr(13) & Chr(10) Then mvarResult = Mid(mvarResult, vbCrLf.Length + 1)
                If Right(mvarResult, vbCrLf.Length) = Chr(13) & Chr(10) Then mvarResult = Mid(mvarResult, 1, mvarResult.Length - vbCrLf.Length)
            End If
            Return mvarResult
        Catch mvarEx As Exception
        Finally
            ' Runs on success and after a caught exception, so a failure returns the partially
            ' reformatted text rather than raising.
            OptimizeMdxCommand = mvarResult
        End Try
    End Function

    ''' <summary>
    ''' Same clean-up as OptimizeMdxCommand, but with a break after every "(", ")", "{" and "}"; for
    ''' example, "SELECT {[A]} ON 0" becomes "SELECT {", "[A]}" and "ON 0" on three lines. It has no
    ''' Nothing check: for Nothing input the Length call throws, the Catch swallows it, and Finally
    ''' returns Nothing.
    ''' </summary>
    Public Shared Function OptimizeMdxCommand1(ByVal InputString As String) As String
        Dim mvarCounter As Integer
        Dim mvarResult As String = String.Empty

        Try
            mvarResult = InputString
            'Clean-Up Carriage Return/Line Feed characters to make it more user friendly for display - Should be done only with MDX queries 
            If mvarResult.Length > 0 Then
                mvarResult = Replace(mvarResult, "|", Chr(13) & Chr(10))
                ' Breaks are added before the collapse loops run, so any blank lines these
                ' replacements create are then merged.
                mvarResult = Replace(mvarResult, "(", "(" & Chr(13) & Chr(10))
                mvarResult = Replace(mvarResult, ")", ")" & Chr(13) & Chr(10))
                mvarResult = Replace(mvarResult, "{", "{" & Chr(13) & Chr(10))
                mvarResult = Replace(mvarResult, "}", "}" & Chr(13) & Chr(10))
                mvarResult = Replace(mvarResult, Chr(9), "   ")
                mvarResult = mvarResult.Trim
                Do While True
                    mvarCounter = InStr(1, mvarResult, Chr(13) & Chr(10) & Chr(13) & Chr(10), CompareMethod.Text)
                    If mvarCounter > 0 Then
                        mvarResult = Replace(mvarResult, Chr(13) & Chr(10) & Chr(13) & Chr(10), Chr(13) & Chr(10))
                        mvarResult = mvarResult.Trim
                    Else
                        Exit Do
                    End If
                Loop
                'Remove <CR/LF><Space>
                Do While True
                    mvarCounter = InStr(1, mvarResult, Chr(13) & Chr(10) & " ", CompareMethod.Text)
                    If mvarCounter > 0 Then
                        mvarResult = Replace(mvarResult, Chr(13) & Chr(10) & " ", Chr(13) & Chr(10))
                        mvarResult = mvarResult.Trim
                    Else
                        Exit Do
                    End If
                Loop
                If Left(mvarResult, vbCrLf.Length) = Chr(13) & Chr(10) Then mvarResult = Mid(mvarResult, vbCrLf.Length + 1)
                If Right(mvarResult, vbCrLf.Length) = Chr(13) & Chr(10) Then mvarResult = Mid(mvarResult, 1, mvarResult.Length - vbCrLf.Length)
            End If
            Return mvarResult
        Catch mvarEx As Exception
        Finally
            OptimizeMdxCommand1 = mvarResult
        End Try
    End Function

End Class
