' Helpers of the designer's catalog imports and report exports: reading the saved definitions,
' checking names, and the colours, fonts and widths written into HTML and report files (the
' results window's own rules).
Imports C1.Win.C1FlexGrid

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class FormQueryDesignerSource

    ''' <summary>
    ''' The value of the node's CDATA section, or its inner text when it holds none.
    ''' </summary>
    Private Function ReadXmlCDataSection(ByVal MyNode As System.Xml.XmlNode) As String
        For Each MyChild As System.Xml.XmlNode In MyNode.ChildNodes
            If TypeOf MyChild Is System.Xml.XmlCDataSection Then Return MyChild.Value
        Next
        Return MyNode.InnerText
    End Function

    ''' <summary>
    ''' The name stored inside a catalog file, or the file's own name without MyExtension when the
    ''' file stores none.
    ''' </summary>
    Private Function InnerOuterNameCheck(ByVal MyInnerName As String, ByVal MyFileName As String, ByVal MyExtension As String) As String
        If Not MyInnerName Is Nothing AndAlso MyInnerName.Trim <> "" Then Return MyInnerName
        Dim MyOuterName As String = IO.Path.GetFileName(MyFileName)
        If MyOuterName.EndsWith(MyExtension, StringComparison.OrdinalIgnoreCase) Then MyOuterName = MyOuterName.Substring(0, MyOuterName.Length - MyExtension.Length)
        Return MyOuterName
    End Function

    ''' <summary>
    ''' False, with a warning, when the name holds a character that Windows file names refuse.
    ''' </summary>
    Private Function CheckItemName(ByVal MyCheckName As String) As Boolean
        If MyCheckName.Trim.IndexOfAny(IO.Path.GetInvalidFileNameChars()) = -1 Then Return True
        MessageBox.Show("Invalid item name." & vbCr & "The invalid characters are: '\','/', ':', '*','?','""','<','>',|'", "Item Name checking", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        Return False
    End Function

    ''' <summary>
    ''' As the calculated sets are imported: the user picks a catalog folder and a .namedset-cfg
    ''' file, a file of another server, database or cube is asked about first, and the named set
    ''' editor opens on the file's name, dimensions and expression for MyNamedSetGroup. Returns the
    ''' set the editor made, or Nothing on cancel, an unreadable file or an error. MyLocation gets
    ''' the chosen folder.
    ''' </summary>
    Private Function ImportLocalNamedSet(ByRef MyNamedSetGroup As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSetGroup, ByRef MyLocation As String) As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet
        Using MyCatalogDialog As New DialogImportFromMasterCatalog(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.CatalogItemTypeEnum.NamedSet)
            If MyCatalogDialog.ShowDialog() <> DialogResult.OK Then Return Nothing
            MyLocation = MyCatalogDialog.ItemFolder
        End Using
        If MyLocation Is Nothing OrElse MyLocation = "" Then Return Nothing
        Dim MyFileDialog As New OpenFileDialog()
        MyFileDialog.Filter = "Named Set (.namedset-cfg)|*.namedset-cfg"
        MyFileDialog.Multiselect = False
        MyFileDialog.InitialDirectory = MyLocation
        If MyFileDialog.ShowDialog(Me) <> DialogResult.OK OrElse MyFileDialog.FileName = "" Then Return Nothing
        Dim MyFileName As String = MyFileDialog.FileName
        Try
            Dim MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim MyContent As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(MyFileName, MyErrorInfo)
            If MyContent = "" Then GarroTix.Utility.Ostalo.Msg(Me, Nothing, GarroTix.Utility.Ostalo.MsgType.Error_Invalid_File, MyFileName) : Return Nothing
            Dim MyDocument As New Garrotix.Orion.Core.CubePlayerXmlDocument()
            MyDocument.LoadXml(MyContent)
            Dim MySet As System.Xml.XmlNode = MyDocument.SelectSingleNode("/NamedSet")
            If MySet Is Nothing Then Return Nothing
            Dim MyValues As New Dictionary(Of String, String)
            For Each MyName As String In New String() {"DisplayName", "Server", "Database", "Cube", "Dimensions", "MdxCommand"}
                Dim MyNode As System.Xml.XmlNode = MySet.SelectSingleNode(MyName)
                MyValues(MyName) = If(MyNode Is Nothing, "", ReadXmlCDataSection(MyNode))
            Next
            Dim MyDisplayName As String = InnerOuterNameCheck(MyValues("DisplayName"), MyFileName, ".namedset-cfg")
            If MyValues("Server").ToLower <> MyNamedSetGroup.Server.NetworkName.ToLower OrElse MyValues("Database").ToLower <> MyNamedSetGroup.Database.Name.ToLower OrElse MyValues("Cube").ToLower <> MyNamedSetGroup.Cube.Name.ToLower Then
                If ServerDBCube(MyValues("Server"), MyValues("Database"), MyValues("Cube"), MyNamedSetGroup.Server.NetworkName, MyNamedSetGroup.Database.Name, MyNamedSetGroup.Cube.Name) <> DialogResult.Yes Then Return Nothing
            End If
            Dim MyEditor As New GarroTix.Dialogs.MSOlap80.InteropAdomd.DialogNamedSetEditor(MyNamedSetGroup, MyDisplayName, MyValues("Dimensions"), MyValues("MdxCommand"))
            MyEditor.ImageList16 = Me.ImageList16
            MyEditor.ImageList16Olap = Me.ImageList16Olap
            MyEditor.InitialiseControlState()
            MyEditor.IsItDesignerCall = True
            MyEditor.ShowDialog()
            Dim MyResult As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.NamedSet = Nothing
            If MyEditor.DialogOk Then MyResult = MyEditor.NamedSet
            MyEditor.Close()
            MyEditor.Dispose()
            Return MyResult
        Catch ex As Exception
            MessageBox.Show(ex.Message, "CubePlayer", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return Nothing
        End Try
    End Function

    Private Shared Function GetFontSize(ByVal MyFont As Font) As String
        Return FormQueryResultsSource.GetFontSize(MyFont)
    End Function

    Private Shared Function GetFontHeight(ByVal MyFont As Font) As String
        Return FormQueryResultsSource.GetFontHeight(MyFont)
    End Function

    Private Shared Function IsEmptyColor(ByVal MyColor As Color) As Boolean
        Return FormQueryResultsSource.IsEmptyColor(MyColor)
    End Function

    Private Shared Function GetValidName(ByVal MyName As String) As String
        Return FormQueryResultsSource.GetValidName(MyName)
    End Function

    Private Shared Function GetHTMLColor(ByVal MyColor As Color) As String
        Return FormQueryResultsSource.GetHTMLColor(MyColor)
    End Function

    Private Function GetHTMLRowHeaderBackgroundColor() As String
        Return GetHTMLRowHeaderBackgroundColor(Me)
    End Function

    Private Shared Function GetHTMLRowHeaderBackgroundColor(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As String
        Return FormQueryResultsSource.GetHTMLRowHeaderBackgroundColor(MyWindow)
    End Function

    Private Function GetHTMLColumnHeaderBackgroundColor() As String
        Return GetHTMLColumnHeaderBackgroundColor(Me)
    End Function

    Private Shared Function GetHTMLColumnHeaderBackgroundColor(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource) As String
        Return FormQueryResultsSource.GetHTMLColumnHeaderBackgroundColor(MyWindow)
    End Function

    Private Function GetColumnWidth(ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) As Integer
        Return GetColumnWidth(Me, MyLevel)
    End Function

    Private Shared Function GetColumnWidth(ByVal MyWindow As GarroTix.Forms.MSOlap80.InteropAdomd.FormQueryResultsSource, ByRef MyLevel As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Level) As Integer
        Return FormQueryResultsSource.GetColumnWidth(MyWindow, MyLevel)
    End Function

End Class
End Namespace
