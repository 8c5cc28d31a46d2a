Namespace HTMLHelp
    ''' <summary>
    ''' Opens the program's help file (NewHelpPath, set from the configuration at start) at a topic
    ''' of <see cref="Mappings" />, or at its contents, index or search page. A Croatian help file
    ''' stands beside it with "_hr" before the extension; when it is missing, the main file is used.
    ''' </summary>
    Public Class HTMLHelp

        Public Shared Property NewHelpPath As String = ""

        Private Shared Function HelpFile(ByVal MyLanguage As LanguageEnum) As String
            If MyLanguage = LanguageEnum.Croatian AndAlso NewHelpPath <> "" Then
                Dim localFile As String = IO.Path.Combine(IO.Path.GetDirectoryName(NewHelpPath), IO.Path.GetFileNameWithoutExtension(NewHelpPath) & "_hr" & IO.Path.GetExtension(NewHelpPath))
                If IO.File.Exists(localFile) Then Return localFile
            End If
            Return NewHelpPath
        End Function

        Private Shared Sub Show(ByVal MyHandle As IntPtr, ByVal MyLanguage As LanguageEnum, ByVal MyNavigator As HelpNavigator, Optional ByVal MyParameter As Object = Nothing)
            If NewHelpPath Is Nothing OrElse NewHelpPath = "" Then Exit Sub
            Help.ShowHelp(Control.FromHandle(MyHandle), HelpFile(MyLanguage), MyNavigator, MyParameter)
        End Sub

        Public Shared Sub ShowHelpTopic(ByVal MyHandle As IntPtr, ByVal MyTopic As Integer, Optional ByVal MyLanguage As LanguageEnum = LanguageEnum.Default)
            Show(MyHandle, MyLanguage, HelpNavigator.TopicId, MyTopic.ToString)
        End Sub

        Public Shared Sub ShowHelpContents(ByVal MyHandle As IntPtr, ByVal MyLanguage As LanguageEnum)
            Show(MyHandle, MyLanguage, HelpNavigator.TableOfContents)
        End Sub

        Public Shared Sub ShowHelpIndex(ByVal MyHandle As IntPtr, ByVal MyLanguage As LanguageEnum)
            Show(MyHandle, MyLanguage, HelpNavigator.Index)
        End Sub

        Public Shared Sub ShowHelpSearch(ByVal MyHandle As IntPtr, ByVal MyLanguage As LanguageEnum)
            Show(MyHandle, MyLanguage, HelpNavigator.Find, "")
        End Sub

    End Class
End Namespace
