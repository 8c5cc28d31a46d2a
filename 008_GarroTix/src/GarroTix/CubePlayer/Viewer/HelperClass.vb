Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions

Namespace GarroTix.CubePlayer.Viewer

''' <summary>
''' Shared helpers of the explorers: free file names in a folder, a new query editor file of a
''' solution, and the connection icons after connections change.
''' </summary>
Friend NotInheritable Class HelperClass

    ''' <summary>
    ''' The path of a file named MyName plus MyExtension in MyFolder that does not exist yet. When
    ''' the name is taken, a number from 1 to MyMaxCount is appended and MyName is changed to the
    ''' name used. Returns an empty string when every number is taken.
    ''' </summary>
    Friend Shared Function GetFileName(ByVal MyFolder As String, ByRef MyName As String, ByVal MyExtension As String, ByVal MyMaxCount As Integer) As String
        Dim path As String = MyFolder & "\" & MyName & MyExtension
        If Not IO.File.Exists(path) Then Return path
        For i As Integer = 1 To MyMaxCount
            path = MyFolder & "\" & MyName & i & MyExtension
            If Not IO.File.Exists(path) Then
                MyName = MyName & i
                Return path
            End If
        Next
        Return ""
    End Function

    ''' <summary>
    ''' Writes an empty query editor file named after MyItemName (made unique) into the
    ''' solution's Editors folder, holding MyMdx as its query command, and returns the editor
    ''' read from it in MyQueryEditor. The caller fills and registers the editor.
    ''' </summary>
    Friend Shared Function CreateQueryFile(ByVal MyQueryEditors As QueryEditors, ByRef MyQueryEditor As QueryEditor, ByRef MyErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase, ByVal MyItemName As String, ByVal MyMdx As String) As Boolean
        MyQueryEditor = Nothing
        Try
            Dim solution As Solution = MyQueryEditors.Solution
            Dim folder As String = solution.Project.ItemLocation & "\" & solution.ItemName & "\Editors"
            IO.Directory.CreateDirectory(folder)
            Dim name As String = MyItemName
            Dim fileName As String = GetFileName(folder, name, ".editor-cfg", 100000)
            If fileName = "" Then Return False

            Dim document As New GarroTix.Orion.Core.CubePlayerXmlDocument
            Dim queryElement As Xml.XmlElement = document.CreateElement("QueryEditor")
            queryElement.SetAttribute("name", name)
            queryElement.SetAttribute("description", "")
            document.AppendChild(queryElement)
            document.InsertBefore(document.CreateXmlDeclaration("1.0", "UTF-16", ""), queryElement)
            ' The editor reads its connection from these names and refuses blank ones: the solution's.
            For Each element As String() In New String()() {New String() {"Server", solution.ServerName}, New String() {"datasourceinfo", ""}, New String() {"Database", solution.DatabaseName}, New String() {"Cube", solution.CubeName}}
                CType(queryElement.AppendChild(document.CreateElement(element(0))), Xml.XmlElement).SetAttribute("name", element(1))
            Next
            queryElement.AppendChild(document.CreateElement("QueryCommand")).AppendChild(document.CreateCDataSection(If(MyMdx, "")))
            For Each elementName As String In New String() {"QueryInternalQueries", "QueryParameters", "QueryLayouts", "QueryProperties"}
                queryElement.AppendChild(document.CreateElement(elementName))
            Next
            Using writer As New IO.StreamWriter(fileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
                document.Save(writer)
            End Using

            MyQueryEditor = New QueryEditor(solution, fileName)
            Return MyQueryEditor.IsValidDocument
        Catch ex As Exception
            MyErrorInfo = New GarroTix.Connectors.MSOlap80.ErrorInfo.ApplicationError( _
                GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorTypeEnum.Other, _
                GarroTix.Connectors.MSOlap80.ErrorInfo.ErrorSeverityEnum.Error, 65535, ex.Message, _
                "GarroTix.CubePlayer.Viewer.HelperClass", "Function: CreateQueryFile()")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes an empty query designer file named after MyItemName (made unique) on the solution's
    ''' server, database and cube into its Designers folder, and returns the designer read from it.
    ''' </summary>
    Friend Shared Function CreateDesignerFile(ByVal MySolution As Solution, ByVal MyItemName As String) As QueryDesigner
        Dim folder As String = MySolution.Project.ItemLocation & "\" & MySolution.ItemName & "\Designers"
        IO.Directory.CreateDirectory(folder)
        Dim fileName As String = GetFileName(folder, MyItemName, ".designer-cfg", 100000)
        If fileName = "" Then Return Nothing
        Dim document As New Xml.XmlDocument
        Dim root As Xml.XmlElement = document.AppendChild(document.CreateElement("QueryDesigner"))
        root.SetAttribute("name", MyItemName)
        root.SetAttribute("description", "")
        For Each element As String() In New String()() {New String() {"Server", MySolution.ServerName}, New String() {"Database", MySolution.DatabaseName}, New String() {"Cube", MySolution.CubeName}}
            CType(root.AppendChild(document.CreateElement(element(0))), Xml.XmlElement).SetAttribute("name", element(1))
        Next
        root.AppendChild(document.CreateElement("QueryCommand"))
        root.AppendChild(document.CreateElement("QueryParameters"))
        document.Save(fileName)
        Dim designer As New QueryDesigner(MySolution, fileName)
        If Not designer.IsValidDocument Then Return Nothing
        Return designer
    End Function

    ''' <summary>
    ''' Redraws the connected state of the registered connections after connections were opened
    ''' or closed.
    ''' </summary>
    Friend Shared Sub RefreshConnectionsState()
        If FormMain.MainForm Is Nothing OrElse FormMain.MainForm.DCProjectExplorer Is Nothing Then Exit Sub
        If FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl Is Nothing Then Exit Sub
        FormMain.MainForm.DCProjectExplorer.ConnectionsExplorerControl.RefreshConnectionsState()
    End Sub

End Class

End Namespace
