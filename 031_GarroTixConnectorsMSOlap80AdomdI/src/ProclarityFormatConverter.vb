Imports System.Xml

Namespace Global.GarroTix.CP3.Lib.Compatibility

    ''' <summary>
    ''' Reads a briefing-book file (.bbk) of another BI tool into its pages and their MDX commands,
    ''' for the solution's query import. The file is XML: every BriefingPage element is one page,
    ''' and the text of each MdxCommand element inside it is one command, in document order.
    ''' </summary>
    Public Class ProclarityFormatConverter

        Public Class BriefingPage3
            Public ReadOnly MdxCommands As New List(Of String)
        End Class

        Public ReadOnly BriefingPages As New List(Of BriefingPage3)

        Public Sub New(ByVal MyFilename As String)
            Dim MyDocument As New XmlDocument()
            MyDocument.XmlResolver = Nothing
            MyDocument.Load(MyFilename)
            For Each MyPageNode As XmlElement In MyDocument.GetElementsByTagName("BriefingPage")
                Dim MyPage As New BriefingPage3
                For Each MyCommandNode As XmlElement In MyPageNode.GetElementsByTagName("MdxCommand")
                    MyPage.MdxCommands.Add(MyCommandNode.InnerText)
                Next
                BriefingPages.Add(MyPage)
            Next
        End Sub
    End Class
End Namespace
