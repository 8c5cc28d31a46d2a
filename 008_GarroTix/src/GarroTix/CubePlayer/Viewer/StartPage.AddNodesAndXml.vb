Imports System.IO
Imports System.Xml
Imports Cydalio.SuperLibrary.Controls.DimensionTree
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

' The start page XML's entries: SaveConnection, SaveWorkspace and SaveReport write them through
' the writers below, and ReadStartPageXML reads them back into the panel's nodes.
Namespace GarroTix.CubePlayer.Viewer
Partial Public Class StartPage

    ''' <summary>
    ''' The CDATA text of the child element MyName of MyNode, or "" when there is none.
    ''' </summary>
    Private Shared Function ChildText(ByVal MyNode As XmlNode, ByVal MyName As String) As String
        Dim MyChild As XmlNode = MyNode.Item(MyName)
        If MyChild Is Nothing Then Return ""
        Return MyChild.InnerText
    End Function

    Private Sub AddTextElement(ByVal MyParent As XmlElement, ByVal MyName As String, ByVal MyText As String)
        Dim MyElement As XmlElement = mvarDocument.CreateElement(MyName)
        MyParent.AppendChild(MyElement)
        MyElement.AppendChild(mvarDocument.CreateCDataSection(If(MyText, "")))
    End Sub

    ''' <summary>
    ''' Adds a node for MyTag to the level of MyGroupNode, styled like the group node and then by
    ''' the saved property string.
    ''' </summary>
    Private Sub AddItemNode(ByVal MyGroupNode As SuperNode, ByVal MyCaption As String, ByVal MyProperty As String, ByVal MyTag As Object)
        If MyGroupNode Is Nothing OrElse MyGroupNode.SuperLevel Is Nothing OrElse MyTag Is Nothing Then Exit Sub
        Dim NewNode As SuperNode = MyGroupNode.Clone()
        If MyProperty <> "" Then NewNode.ParseString(MyProperty)
        NewNode.Caption = MyCaption
        NewNode.CanBeDeleted = True
        NewNode.Tag = MyTag
        NewNode.SuperNodeType = ItemNodeType(MyGroupNode.SuperLevel)
        MyGroupNode.SuperLevel.SuperNodes.Add(NewNode)
    End Sub

    ''' <summary>
    ''' The node type of an entry of MyLevel, which the styles and the moves of the panel test.
    ''' </summary>
    Friend Shared Function ItemNodeType(ByVal MyLevel As SuperLevel) As SuperNodeTypeEnum
        If MyLevel Is Nothing Then Return SuperNodeTypeEnum.Report
        Select Case MyLevel.LevelType
            Case SuperLevelTypeEnum.Connection
                Return SuperNodeTypeEnum.Connection
            Case SuperLevelTypeEnum.Workspace
                Return SuperNodeTypeEnum.Workspace
            Case Else
                Return SuperNodeTypeEnum.Report
        End Select
    End Function

    ''' <summary>
    ''' Writes one Connection entry: its name, node style and cube, and saves the panel, as the save
    ''' of a single node does (the closing question then keeps or undoes the changes).
    ''' </summary>
    Private Sub AddConnection(ByVal MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection, ByRef MyErrorInfo As VirtualErrorInfoBase, ByVal MyProperty As String)
        Dim MyElement As XmlElement = mvarDocument.CreateElement(ELEMENT_CONNECTION)
        mvarConnectionsNode.AppendChild(MyElement)
        AddTextElement(MyElement, "DisplayName", MyConnection.DisplayName)
        AddTextElement(MyElement, "Property", MyProperty)
        AddTextElement(MyElement, "ServerName", MyConnection.ServerName)
        AddTextElement(MyElement, "DatabaseName", MyConnection.DatabaseName)
        AddTextElement(MyElement, "CubeName", MyConnection.CubeName)
        If TestingSave Then OnSaveDocument() Else mvarDocument.Save(mvarFileName)
    End Sub

    ''' <summary>
    ''' Reads a Connection entry: the registered connection of that name gets its node. A
    ''' connection no longer registered is left out.
    ''' </summary>
    Private Sub AddConnection(ByVal MyNode As XmlNode)
        Try
            Dim MyName As String = ChildText(MyNode, "DisplayName")
            If MyName = "" Then Exit Sub
            Dim MyConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection = FormMain.MainForm.SolutionClient.InteropAdomdServerClient.Connections(MyName)
            AddItemNode(mvarFormStartPage.SNDefaultConnection, MyName, ChildText(MyNode, "Property"), MyConnection)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub AddWorkSpace(ByVal MyProject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project, ByRef MyErrorInfo As VirtualErrorInfoBase, ByVal MyProperty As String)
        Dim MyElement As XmlElement = mvarDocument.CreateElement(ELEMENT_WORKSPACE)
        mvarWorkspacesNode.AppendChild(MyElement)
        AddTextElement(MyElement, "DisplayName", MyProject.ItemName)
        AddTextElement(MyElement, "Property", MyProperty)
        If TestingSave Then OnSaveDocument() Else mvarDocument.Save(mvarFileName)
    End Sub

    ''' <summary>
    ''' Reads a Workspace entry: the open project of that name gets its node.
    ''' </summary>
    Private Sub AddWorkSpace(ByVal MyNode As XmlNode)
        Try
            Dim MyName As String = ChildText(MyNode, "DisplayName")
            If MyName = "" Then Exit Sub
            Dim MyProject As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project = FormMain.MainForm.SolutionClient.Projects(MyName)
            AddItemNode(mvarFormStartPage.SNDefaultWorkspace, MyName, ChildText(MyNode, "Property"), MyProject)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' A report group added on the form is kept by saving the report groups.
    ''' </summary>
    Friend Sub AddReportGroup(ByVal MyNode As SuperNode)
        If MyNode Is Nothing Then Exit Sub
        SaveReport(True)
    End Sub

    ''' <summary>
    ''' Reads a ReportGroup entry. The first five fill the default report groups; the others get a
    ''' new deletable level, as the form's New Report Group makes it. Each Report entry becomes a
    ''' node holding its object, or a CPUnknownObject when the object is not found.
    ''' </summary>
    Private Sub AddReportGroup(ByVal MyNode As XmlNode, ByVal MyIndex As Integer)
        Dim MyGroupNode As SuperNode = Nothing
        Select Case MyIndex
            Case 1 : MyGroupNode = mvarFormStartPage.SNDefaultReport1
            Case 2 : MyGroupNode = mvarFormStartPage.SNDefaultReport2
            Case 3 : MyGroupNode = mvarFormStartPage.SNDefaultReport3
            Case 4 : MyGroupNode = mvarFormStartPage.SNDefaultReport4
            Case 5 : MyGroupNode = mvarFormStartPage.SNDefaultReport5
            Case Else
                Dim MyLevel As New SuperLevel
                MyLevel.CanBeDeleted = True
                MyLevel.LevelType = SuperLevelTypeEnum.Report
                mvarFormStartPage.MainPanel.SuperLevels.Add(MyLevel)
                MyGroupNode = New SuperNode
                MyLevel.SuperNodes.Add(MyGroupNode)
                MyGroupNode.BackColor1 = Color.FromArgb(0, 192, 0)
                MyGroupNode.BackColor2 = Color.FromArgb(192, 255, 192)
                MyGroupNode.BorderColor = SystemColors.ActiveCaption
                MyGroupNode.CanBeDeleted = True
                MyGroupNode.BoldSelected = True
                MyGroupNode.Font = New Font("Tahoma", 8.0!)
                MyGroupNode.ForeColor = SystemColors.ControlText
                MyGroupNode.GradientMode = SuperLinearGradientMode.Vertical
                MyGroupNode.ImageList = FormMain.MainForm.ImageList16
                MyGroupNode.ImagePosition = ImagePosition.Left
                MyGroupNode.ImageIndex = 118
                MyGroupNode.Indent = 3
                MyGroupNode.SuperNodeType = SuperNodeTypeEnum.Report
        End Select
        If MyGroupNode Is Nothing Then Exit Sub
        Dim MyCaption As String = ChildText(MyNode, "DisplayName")
        If MyCaption <> "" Then MyGroupNode.Caption = MyCaption
        Dim MyProperty As String = ChildText(MyNode, "Property")
        If MyProperty <> "" Then MyGroupNode.ParseString(MyProperty)
        Dim MyReports As XmlNode = MyNode.Item(ELEMENT_REPORTS)
        If MyReports Is Nothing Then Exit Sub
        For Each MyReport As XmlNode In MyReports.ChildNodes
            If MyReport.Name <> ELEMENT_REPORT Then Continue For
            Try
                Dim MyName As String = ChildText(MyReport, "DisplayName")
                If MyName = "" Then Continue For
                Dim MyType As StartPage.ReportType = CType([Enum].Parse(GetType(StartPage.ReportType), ChildText(MyReport, ELEMENT_REPORT_TYPE)), StartPage.ReportType)
                Dim MyLocation As String = ChildText(MyReport, ELEMENT_REPORT_LOCATION)
                Dim MyTag As Object = Nothing
                Select Case MyType
                    Case StartPage.ReportType.RDL
                        ' As the Reporting Services explorer's GetReport makes it: the saved server
                        ' name and URL, and the report's catalog path.
                        Dim MyRDL As New GarroTix.ReportingServices.ObjectModel.Report
                        MyRDL.Name = MyName
                        MyRDL.CatalogItem.Path = MyLocation
                        MyRDL.Server = New GarroTix.ReportingServices.ObjectModel.Server(ChildText(MyReport, "ServerName"), ChildText(MyReport, "DatabaseName"))
                        MyTag = MyRDL
                    Case StartPage.ReportType.DynamicDocument
                        MyTag = GetSolution(MyName)
                    Case StartPage.ReportType.DashBoard
                        MyTag = GetQueryDashBoard(MyName)
                    Case StartPage.ReportType.StaticReport
                        MyTag = GetStaticReport(MyName)
                    Case StartPage.ReportType.RemoteFilesQuery
                        If File.Exists(MyLocation) Then MyTag = New CPRepositoryFile(MyLocation)
                    Case StartPage.ReportType.ExistingFilesQuery
                        If File.Exists(MyLocation) Then MyTag = New CPExistingFile(MyLocation)
                    Case StartPage.ReportType.LocalRepositoryFilesQuery
                        If File.Exists(MyLocation) Then MyTag = New LocalRepositoryFile(MyLocation)
                    Case StartPage.ReportType.MasterCatalogFilesQuery
                        If File.Exists(MyLocation) Then MyTag = New CPCatalogFile(MyLocation)
                End Select
                If MyTag Is Nothing Then MyTag = New CPUnknownObject(MyName, MyType)
                AddItemNode(MyGroupNode, MyName, ChildText(MyReport, "Property"), MyTag)
            Catch ex As Exception
            End Try
        Next
    End Sub

End Class
End Namespace
