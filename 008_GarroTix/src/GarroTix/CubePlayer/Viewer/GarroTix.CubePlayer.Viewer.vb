' Writes, clears and prunes the start page's tree of SuperLevels and their SuperNodes. SaveReport
' walks one level's nodes and classifies each by the exact runtime type of its Tag. For each node
' it recognizes, it appends a report element built from CDATA sections in mvarDocument to the
' element the caller passes in. IsClearEnabled, ClearPage and ClearPage_ChangeStartPage act on
' every level of the main panel, reached through FormMain.MainForm.DCStartPage. RemoveConnection
' and RemoveWorkspace remove one matching node from the level of the form's default connection or
' workspace node, then save that list again and refresh the form. Every loop over a level's nodes
' starts at index 1, so the node at index 0 is never saved, matched or cleared.
Imports System.Xml
Imports System.IO
Imports Cydalio.SuperLibrary.Controls.DimensionTree

Imports GarroTix.Connectors.MSOlap80.Panels
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Connectors.MSOlap80.Common

Imports GarroTix.ReportingServices
Imports GarroTix.ReportingServices.ObjectModel

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class StartPage

    ''' <summary>
    ''' Appends one report element per recognized node of MyLevel to MyReportsElement, and as a side
    ''' effect renames each saved node's caption to the name it resolved; neither ByRef argument is
    ''' reassigned.
    ''' </summary>
    Private Sub SaveReport(ByRef MyLevel As SuperLevel, ByRef MyReportsElement As XmlElement)
        If MyLevel Is Nothing Then Return

        ' Nodes.
        If MyLevel.SuperNodes Is Nothing Then Return
        ' A count of 1 means only the node at index 0 exists, which the loop below never reads, so
        ' there is nothing to save.
        If MyLevel.SuperNodes.Count <= 1 Then Return

        Dim i As Integer

        Dim ReportName As String, ReportLocation As String
        Dim ReportType As StartPage.ReportType

        Dim ReportTypeRemoteFilesQuery As CPRepositoryFile = Nothing
        Dim ReportTypeExistingFilesQuery As CPExistingFile = Nothing
        Dim ReportTypeLocalRepositoryFilesQuery As LocalRepositoryFile = Nothing
        Dim ReportTypeMasterCatalogFilesQuery As CPCatalogFile = Nothing

        Dim RDLNode As Report = Nothing

        Dim CurrentElement As XmlElement
        Dim SubElement As XmlElement, CDataElement As XmlCDataSection

        ' Index 0 is skipped here, matching the Count <= 1 guard above.
        For i = 1 To MyLevel.SuperNodes.Count - 1
            If MyLevel.SuperNodes(i) Is Nothing Then Continue For
            If MyLevel.SuperNodes(i).Tag Is Nothing Then Continue For

            ' Name and type are reset for every node, so a node whose Tag matches no case keeps ""
            ' and Unknown and is dropped by the check before the elements are built.
            ReportName = ""
            ReportLocation = ""

            ReportType = StartPage.ReportType.Unknown
            ' This reset matters for string tags: they also yield RemoteFilesQuery but leave this
            ' variable Nothing, so the RemoteFilesQuery block below adds no server, database or
            ' cube elements for them.
            ReportTypeRemoteFilesQuery = Nothing

            ' Select Case True runs the first case whose test is true; GetType Is compares exact
            ' types, so a subclass of any listed type matches no case and its node is skipped.
            Select Case True
                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(Report)

                    RDLNode = MyLevel.SuperNodes(i).Tag
                    ReportName = RDLNode.Name

                    ReportType = StartPage.ReportType.RDL
                    ReportLocation = RDLNode.CatalogItem.Path

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(CPUnknownObject)

                    ' A non-empty node caption wins over the object's DisplayName; the type comes
                    ' from the object itself, so an Unknown value there still drops the node.
                    If MyLevel.SuperNodes(i).Caption <> "" Then
                        ReportName = MyLevel.SuperNodes(i).Caption
                    Else
                        ReportName = DirectCast(MyLevel.SuperNodes(i).Tag, CPUnknownObject).DisplayName
                    End If

                    ReportType = DirectCast(MyLevel.SuperNodes(i).Tag, CPUnknownObject).ReportType

                ' Solution, StaticReport and QueryDashBoard nodes set no location, so an empty
                ' Location CDATA is written for them.
                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(Solution)

                    ReportName = CType(MyLevel.SuperNodes(i).Tag, Solution).ItemName
                    ReportType = StartPage.ReportType.DynamicDocument

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(StaticReport)

                    ReportName = CType(MyLevel.SuperNodes(i).Tag, StaticReport).ItemName
                    ReportType = StartPage.ReportType.StaticReport

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(QueryDashBoard)

                    ReportName = CType(MyLevel.SuperNodes(i).Tag, QueryDashBoard).ItemName
                    ReportType = StartPage.ReportType.DashBoard

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(CPRepositoryFile)

                    ' Assigning the Object Tag to a typed variable relies on implicit late
                    ' conversion; the GetType test just above guarantees it succeeds.
                    ReportTypeRemoteFilesQuery = MyLevel.SuperNodes(i).Tag

                    ReportName = ReportTypeRemoteFilesQuery.ItemName
                    ReportType = StartPage.ReportType.RemoteFilesQuery
                    ReportLocation = ReportTypeRemoteFilesQuery.FileInfo.FullName

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(CPExistingFile)

                    ReportTypeExistingFilesQuery = MyLevel.SuperNodes(i).Tag

                    ReportName = ReportTypeExistingFilesQuery.ItemName
                    ReportType = StartPage.ReportType.ExistingFilesQuery
                    ReportLocation = ReportTypeExistingFilesQuery.FileInfo.FullName

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(LocalRepositoryFile)

                    ReportTypeLocalRepositoryFilesQuery = MyLevel.SuperNodes(i).Tag

                    ReportName = ReportTypeLocalRepositoryFilesQuery.DisplayName
                    ReportType = StartPage.ReportType.LocalRepositoryFilesQuery
                    ReportLocation = ReportTypeLocalRepositoryFilesQuery.DisplayFile

                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(CPCatalogFile)

                    ReportTypeMasterCatalogFilesQuery = MyLevel.SuperNodes(i).Tag

                    ReportName = ReportTypeMasterCatalogFilesQuery.DisplayName
                    ReportType = StartPage.ReportType.MasterCatalogFilesQuery
                    ReportLocation = ReportTypeMasterCatalogFilesQuery.DisplayFile

                ' A string Tag is treated as a file path, and only a file that exists is recorded.
                ' For example, "C:\q\Sales.mdx" gives the name "Sales". Replace removes every
                ' occurrence of the extension text, so "x.mdx.mdx" gives "x".
                Case MyLevel.SuperNodes(i).Tag.GetType Is GetType(String)

                    Dim MyFile As FileInfo

                    Try

                        ' FileInfo throws for an invalid path; the exception is handed to
                        ' Utility.E, and the name stays "", so the node is skipped.
                        MyFile = New FileInfo(CStr(MyLevel.SuperNodes(i).Tag))

                        If MyFile.Exists Then

                            ReportName = If(MyFile.Extension = "", MyFile.Name, MyFile.Name.Replace(MyFile.Extension, ""))
                            ReportType = StartPage.ReportType.RemoteFilesQuery
                            ReportLocation = MyFile.FullName

                        End If

                    Catch ex As Exception

                        GarroTix.Orion.Utility.E(ex)

                    End Try

            End Select

            ' A node is written only when both a name and a known type were resolved.
            If ReportName <> "" AndAlso ReportType <> StartPage.ReportType.Unknown Then
                ' Create report elements.
                CurrentElement = mvarDocument.CreateElement(ELEMENT_REPORT)
                MyReportsElement.AppendChild(CurrentElement)

                SubElement = mvarDocument.CreateElement("DisplayName")
                CurrentElement.AppendChild(SubElement)

                CDataElement = mvarDocument.CreateCDataSection(ReportName)
                SubElement.AppendChild(CDataElement)

                SubElement = mvarDocument.CreateElement("Property")
                CurrentElement.AppendChild(SubElement)

                ' The node's own BuildString text is stored unchanged as the Property value.
                CDataElement = mvarDocument.CreateCDataSection(MyLevel.SuperNodes(i).BuildString)
                SubElement.AppendChild(CDataElement)


                SubElement = mvarDocument.CreateElement(ELEMENT_REPORT_TYPE)
                CurrentElement.AppendChild(SubElement)

                ' ToString writes the enum member name, for example "RDL", not its numeric value.
                CDataElement = mvarDocument.CreateCDataSection(ReportType.ToString)
                SubElement.AppendChild(CDataElement)


                SubElement = mvarDocument.CreateElement(ELEMENT_REPORT_LOCATION)
                CurrentElement.AppendChild(SubElement)

                CDataElement = mvarDocument.CreateCDataSection(ReportLocation)
                SubElement.AppendChild(CDataElement)

                ' RdlNode keeps its value from earlier iterations, so the ReportType test is what
                ' limits this block to nodes resolved as RDL in this pass.
                If ReportType = StartPage.ReportType.RDL AndAlso Not RDLNode Is Nothing Then

                    SubElement = mvarDocument.CreateElement("ServerName")
                    CurrentElement.AppendChild(SubElement)

                    ' With no Server object, ServerName is written as an empty CDATA section
                    ' instead of failing.
                    CDataElement = mvarDocument.CreateCDataSection(If(RDLNode.Server Is Nothing, "", RDLNode.Server.Name))

                    SubElement.AppendChild(CDataElement)

                    ' For RDL reports, the DatabaseName element holds the server URL and CubeName
                    ' holds the catalog path.
                    SubElement = mvarDocument.CreateElement("DatabaseName")
                    CurrentElement.AppendChild(SubElement)

                    Dim ServerUrlLocal As String = ""

                    ' When the report carries no URL, the server's RegisteredUrl is used; any
                    ' exception while reading it is ignored and leaves the value "".
                    If RDLNode.ServerUrl = "" Then

                        Try

                            If Not RDLNode.Server Is Nothing Then

                                Dim ServerLocal As GarroTix.ReportingServices.ObjectModel.Server = RDLNode.Server
                                ServerUrlLocal = ServerLocal.RegisteredUrl

                            End If

                        Catch ex As Exception

                        End Try

                    Else

                        ServerUrlLocal = RDLNode.ServerUrl

                    End If

                    CDataElement = mvarDocument.CreateCDataSection(ServerUrlLocal)

                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("CubeName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(RDLNode.CatalogItem.Path)

                    SubElement.AppendChild(CDataElement)

                End If

                ' The object-null test excludes RemoteFilesQuery entries that came from plain
                ' string tags, which have no server, database or cube to write.
                If ReportType = StartPage.ReportType.RemoteFilesQuery AndAlso Not ReportTypeRemoteFilesQuery Is Nothing Then

                    SubElement = mvarDocument.CreateElement("ServerName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeRemoteFilesQuery.ServerName)
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("DatabaseName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeRemoteFilesQuery.DatabaseName)
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("CubeName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeRemoteFilesQuery.CubeName)
                    SubElement.AppendChild(CDataElement)

                End If

                If ReportType = StartPage.ReportType.ExistingFilesQuery AndAlso Not ReportTypeExistingFilesQuery Is Nothing Then

                    SubElement = mvarDocument.CreateElement("ServerName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeExistingFilesQuery.ServerName)
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("DatabaseName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeExistingFilesQuery.DatabaseName)
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("CubeName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection(ReportTypeExistingFilesQuery.CubeName)
                    SubElement.AppendChild(CDataElement)

                End If

                ' Local repository entries get the same three elements with empty values, so every
                ' entry of this type has the same set of children.
                If ReportType = StartPage.ReportType.LocalRepositoryFilesQuery AndAlso Not ReportTypeLocalRepositoryFilesQuery Is Nothing Then

                    SubElement = mvarDocument.CreateElement("ServerName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("DatabaseName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("CubeName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                End If

                ' Master catalog entries likewise get empty ServerName, DatabaseName and CubeName
                ' values.
                If ReportType = StartPage.ReportType.MasterCatalogFilesQuery AndAlso Not ReportTypeMasterCatalogFilesQuery Is Nothing Then

                    SubElement = mvarDocument.CreateElement("ServerName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("DatabaseName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                    SubElement = mvarDocument.CreateElement("CubeName")
                    CurrentElement.AppendChild(SubElement)

                    CDataElement = mvarDocument.CreateCDataSection("")
                    SubElement.AppendChild(CDataElement)

                End If

                ' Brings the node's caption into line with the saved name. For example, a
                ' CPUnknownObject node with an empty caption takes the object's DisplayName.
                If Not MyLevel.SuperNodes(i).Caption.Equals(ReportName) Then
                    MyLevel.SuperNodes(i).Caption = ReportName
                End If

            End If

        Next

    End Sub

    ''' <summary>
    ''' True as soon as any level holds at least one node, counting the node at index 0, even though
    ''' clearing keeps that node.
    ''' </summary>
    Friend ReadOnly Property IsClearEnabled() As Boolean

        Get

            ' With no levels, there is nothing to clear.
            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count = 0 Then Return False

            Dim MyLevel As SuperLevel

            For Each MyLevel In FormMain.MainForm.DCStartPage.MainPanel.SuperLevels
                If Not MyLevel.SuperNodes Is Nothing AndAlso MyLevel.SuperNodes.Count > 0 Then Return True
            Next

            Return False

        End Get

    End Property

    ''' <summary>
    ''' Every exception from the clear is swallowed, so callers get no sign that it failed partway
    ''' through.
    ''' </summary>
    Friend Sub ClearPage()

        Try

            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count = 0 Then Return

            ClearPage_ChangeStartPage()

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Deletable levels are removed entirely; every other level loses all its nodes except the one
    ''' at index 0.
    ''' </summary>
    Private Sub ClearPage_ChangeStartPage()

        Try

            If FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count = 0 Then Return

            Dim MyLevel As SuperLevel

            Dim j As Integer

            ' Walks backwards so that removing a level does not shift the index of a level still
            ' to be visited.
            For j = FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Count - 1 To 0 Step -1

                MyLevel = FormMain.MainForm.DCStartPage.MainPanel.SuperLevels(j)

                If MyLevel.CanBeDeleted Then

                    FormMain.MainForm.DCStartPage.MainPanel.SuperLevels.Remove(MyLevel)

                ElseIf Not MyLevel.SuperNodes Is Nothing Then

                    If MyLevel.SuperNodes.Count > 0 Then

                        ' Also goes backwards, stopping at 1 so the node at index 0 stays; each
                        ' Remove_Clear failure is swallowed so the remaining nodes are still
                        ' tried.
                        For i As Integer = MyLevel.SuperNodes.Count - 1 To 1 Step -1
                            Try
                                MyLevel.SuperNodes.Remove_Clear(MyLevel.SuperNodes(i))
                            Catch ex As Exception

                            End Try
                        Next

                    End If

                End If

            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Finds the first node in the default connection's level whose Connection tag matches MyItem
    ''' on display, server, database and cube names, all compared with case-sensitive String.Equals.
    ''' It removes that node, persists the list and repaints the form.
    ''' </summary>
    Friend Sub RemoveConnection(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection)

        If MyItem Is Nothing Then Return

        ' Every guard returns silently, so a missing default node or an empty level makes the call
        ' a no-op.
        If mvarFormStartPage.SNDefaultConnection Is Nothing Then Return

        If mvarFormStartPage.SNDefaultConnection.SuperLevel Is Nothing Then Return

        Dim MyLevel As SuperLevel = mvarFormStartPage.SNDefaultConnection.SuperLevel

        If MyLevel Is Nothing Then Return

        If MyLevel.SuperNodes Is Nothing Then Return

        If MyLevel.SuperNodes.Count <= 1 Then Return

        Dim bFound As Boolean = False

        Dim SNFoundNode As SuperNode = Nothing

        If MyLevel.SuperNodes.Count > 1 Then

            Dim SuperNodeIndex As Integer
            Dim SuperConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection

            For SuperNodeIndex = 1 To MyLevel.SuperNodes.Count - 1
                If Not MyLevel.SuperNodes(SuperNodeIndex) Is Nothing Then
                    If Not MyLevel.SuperNodes(SuperNodeIndex).Tag Is Nothing Then
                        ' Only tags of exactly this Connection type are compared; other node types
                        ' in the level are ignored.
                        If MyLevel.SuperNodes(SuperNodeIndex).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Server.Connection) Then
                            SuperConnection = MyLevel.SuperNodes(SuperNodeIndex).Tag
                            If SuperConnection.DisplayName.Equals(MyItem.DisplayName) AndAlso _
                               SuperConnection.ServerName.Equals(MyItem.ServerName) AndAlso _
                               SuperConnection.DatabaseName.Equals(MyItem.DatabaseName) AndAlso _
                               SuperConnection.CubeName.Equals(MyItem.CubeName) Then
                                SNFoundNode = MyLevel.SuperNodes(SuperNodeIndex)
                                bFound = True
                                ' Only the first match is removed; a duplicate connection further
                                ' down stays in the level.
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If Not bFound Then Return

        If SNFoundNode Is Nothing Then Return

        ' The node is removed before SaveConnection runs, so the saved list no longer contains it.
        MyLevel.SuperNodes.Remove(SNFoundNode)

        SaveConnection(True)

        mvarFormStartPage.Refresh()

    End Sub

    ''' <summary>
    ''' Same flow as RemoveConnection, but for the default workspace's level, matching Project tags
    ''' on ItemName alone with a case-sensitive comparison.
    ''' </summary>
    Friend Sub RemoveWorkspace(ByRef MyItem As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project)

        If MyItem Is Nothing Then Return

        If mvarFormStartPage.SNDefaultWorkspace Is Nothing Then Return

        If mvarFormStartPage.SNDefaultWorkspace.SuperLevel Is Nothing Then Return

        Dim MyLevel As SuperLevel = mvarFormStartPage.SNDefaultWorkspace.SuperLevel

        If MyLevel Is Nothing Then Return

        If MyLevel.SuperNodes Is Nothing Then Return

        If MyLevel.SuperNodes.Count <= 1 Then Return

        Dim bFound As Boolean = False

        Dim SNFoundNode As SuperNode = Nothing

        If MyLevel.SuperNodes.Count > 1 Then

            Dim SuperNodeIndex As Integer
            Dim SuperConnection As GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project

            For SuperNodeIndex = 1 To MyLevel.SuperNodes.Count - 1
                If Not MyLevel.SuperNodes(SuperNodeIndex) Is Nothing Then
                    If Not MyLevel.SuperNodes(SuperNodeIndex).Tag Is Nothing Then
                        ' Exact type test, so only Project tags are compared.
                        If MyLevel.SuperNodes(SuperNodeIndex).Tag.GetType Is GetType(GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.Project) Then
                            SuperConnection = MyLevel.SuperNodes(SuperNodeIndex).Tag
                            If SuperConnection.ItemName.Equals(MyItem.ItemName) Then
                                SNFoundNode = MyLevel.SuperNodes(SuperNodeIndex)
                                bFound = True
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next
        End If

        If Not bFound Then Return

        If SNFoundNode Is Nothing Then Return

        ' The node is removed before SaveWorkspace runs, so the saved list no longer contains it;
        ' the form is refreshed afterwards to show the change.
        MyLevel.SuperNodes.Remove(SNFoundNode)

        SaveWorkspace(True)

        mvarFormStartPage.Refresh()

    End Sub

End Class
End Namespace
