' Rewrites one locally stored dashboard XML file so that its panels and their query parameters
' point to a different server, database and cube. ChangeLocalDashBoard reads the file through
' XMLHelper.ReadFile and checks that the first QueryDashBoard element has the expected attribute
' layout and groups. It then walks every group, every panel in it and every QueryParameter of each
' panel. Matching and replacement use the form-level FindServer/ReplaceServer,
' FindDatabase/ReplaceDatabase and FindCube/ReplaceCube values, where a Find value of "*" matches
' anything. Cube renames also pass the MDX text through GetChangeCubeName, and the edited document
' is handed to WriteMe only when some rewrite has set the change flag.
Imports System.Windows.Forms
Imports C1.Win.C1Ribbon
Imports GarroTix.Orion.Core
Imports System.Xml
Imports GarroTix.Connectors.MSOlap80
Imports Microsoft.AnalysisServices

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1RibbonForm

#Region "Scan LocalDashBoards"


    ''' <summary>
    ''' Rewrites the server, database and cube that one local dashboard file points to, using the
    ''' FindServer/ReplaceServer, FindDatabase/ReplaceDatabase and FindCube/ReplaceCube pairs.
    ''' Returns True only after WriteMe has run. A missing file, empty or malformed content, an
    ''' unexpected layout, no change or any exception all return False.
    ''' </summary>
    Private Function ChangeLocalDashBoard(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try
            ' DisplayFile is the path that is both checked here and read below, so a missing file
            ' ends the work for this entry before any parsing.
            If Not System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) Then
                Return False
            End If

            ' This is passed to ReadFile to receive error details, but it is not examined
            ' afterwards. A read problem is therefore seen here only through the returned string.
            Dim MyVirtualErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing

            Dim sTmp As String

            ' The whole file is read into one string, and the document is built from that string
            ' rather than loaded from the path directly.
            sTmp = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile( _
                                        MyLocalRepositoryFile.DisplayFile, _
                                        MyVirtualErrorInfo)

            ' An empty result stops here, before LoadXml would be given empty input.
            If sTmp = "" Then
                Return False
            End If


            Dim MyCubePlayerXmlDocument As CubePlayerXmlDocument = New CubePlayerXmlDocument()
            ' LoadXml throws on malformed XML. The outer Catch turns that into False, so nothing
            ' is written.
            MyCubePlayerXmlDocument.LoadXml(sTmp)

            'Lists des Dashboards
            Dim QueryDashBoardlist As XmlNodeList = MyCubePlayerXmlDocument.GetElementsByTagName("QueryDashBoard")

            'Pas de Dashboards
            If QueryDashBoardlist.Count <= 0 Then
                Return False
            End If

            'Aucun DashBoard
            Dim MyQueryDashBoard As XmlNode = QueryDashBoardlist.Item(0)
            ' GetElementsByTagName searches the whole tree in document order. Only the first
            ' QueryDashBoard found is processed, and any later ones in the same file are left
            ' untouched.
            If Not MyQueryDashBoard.Name = "QueryDashBoard" Then
                Return False
            End If

            ' At least three attributes are required, and the checks below also fix their order. A
            ' file whose name, location and Direction attributes appear in another order is
            ' rejected even though all three exist.
            If MyQueryDashBoard.Attributes.Count < 3 Then
                Return False
            End If


            ' Attribute names are compared case-sensitively with Equals, so "Name" or "direction"
            ' fails the check.
            If Not MyQueryDashBoard.Attributes(0).Name.Equals("name") Then
                Return False
            End If
            If Not MyQueryDashBoard.Attributes(1).Name.Equals("location") Then
                Return False
            End If
            If Not MyQueryDashBoard.Attributes(2).Name.Equals("Direction") Then
                Return False
            End If

            'Pas de nom
            If MyQueryDashBoard.Attributes("name").Value = "" Then
                Return False
            End If

            'Aucun DashBoard
            If MyQueryDashBoard.ChildNodes.Count <= 0 Then
                ' ChildNodes counts every kind of child node, so a comment alone would pass here.
                ' The QueryDashBoardGroups lookup below is what actually requires content.
                Return False
            End If


            Dim MyQueryDashBoardGroups As XmlNode

            ' SelectSingleNode with a bare name looks only at direct children, so
            ' QueryDashBoardGroups must sit immediately under QueryDashBoard.
            MyQueryDashBoardGroups = MyQueryDashBoard.SelectSingleNode("QueryDashBoardGroups")

            'Aucun GROUPES
            If MyQueryDashBoardGroups Is Nothing Then
                Return False
            End If


            ' The groups must likewise be direct children of QueryDashBoardGroups. A groups
            ' element with none of them rejects the whole file.
            Dim MyQueryDashBoardGroupList As XmlNodeList = MyQueryDashBoardGroups.SelectNodes("QueryDashBoardGroup")

            'Pas de GROUPES
            If MyQueryDashBoardGroupList.Count <= 0 Then
                Return False
            End If

            ' Groups and panels are walked by index in document order. Every matching panel in
            ' every group is rewritten in the same pass.
            Dim MyQueryDashBoardGroupIndex As Integer

            ' Set by the panel-level rewrites further down and by any parameter rewrite that sets
            ' bParameterChanged. This flag alone decides whether the file is written.
            Dim MySolutionChanged As Boolean = False

            'ON BOUCLE SUR LES GROUPES

            For MyQueryDashBoardGroupIndex = 0 To MyQueryDashBoardGroupList.Count - 1


                ' A group without a QueryDashBoardPanels child is skipped silently rather than
                ' failing the file.
                Dim MyQueryDashBoardPanels As XmlNode = MyQueryDashBoardGroupList(MyQueryDashBoardGroupIndex).SelectSingleNode("QueryDashBoardPanels")

                'GROUPES: on a des panels
                If Not MyQueryDashBoardPanels Is Nothing Then

                    'ON RECUPERE LA LISTE DES PANELS DU QueryDashBoardPanels
                    Dim MyQueryDashBoardPanelList As XmlNodeList = MyQueryDashBoardPanels.SelectNodes("QueryDashBoardPanel")

                    'THERE IS QueryDashBoardPanels
                    If Not MyQueryDashBoardPanelList Is Nothing Then
                        ' An empty panel list also skips the group. Earlier groups' changes still
                        ' count toward the write.
                        If MyQueryDashBoardPanelList.Count > 0 Then

                            Dim MyQueryDashBoardPanelIndex As Integer

                            'LES GROUPES ONT DES PANELS -> MISE A JOUR DES PANELS PAR GROUPES
                            For MyQueryDashBoardPanelIndex = 0 To MyQueryDashBoardPanelList.Count - 1

                                Dim MyServerNode As XmlNode
                                Dim MyDatabaseNode As XmlNode
                                Dim MyCubeNode As XmlNode

                                ' The panel-level Server, Database and Cube are direct children of
                                ' the panel. Their value is later read from their first attribute
                                ' whatever its name, unlike the parameters, which use an attribute
                                ' called value.
                                MyServerNode = MyQueryDashBoardPanelList(MyQueryDashBoardPanelIndex).SelectSingleNode("Server")
                                MyDatabaseNode = MyQueryDashBoardPanelList(MyQueryDashBoardPanelIndex).SelectSingleNode("Database")
                                MyCubeNode = MyQueryDashBoardPanelList(MyQueryDashBoardPanelIndex).SelectSingleNode("Cube")

                                Dim MyQueryParametersNode As XmlNode = MyQueryDashBoardPanelList(MyQueryDashBoardPanelIndex).SelectSingleNode("QueryParameters")

                                'ON CHANGE LES QueryParameters
                                If Not MyQueryParametersNode Is Nothing Then
                                    ' This inner Try covers only the parameter loop. An exception
                                    ' here, such as a matched Property with no value attribute,
                                    ' abandons the remaining parameters of this panel. Change
                                    ' flags already set are kept, and the panel-level rewrite
                                    ' below still runs.
                                    Try

                                        Dim MyXmlNodeList As XmlNodeList = MyQueryParametersNode.SelectNodes("QueryParameter")

                                        For Each MyXmlNode As XmlNode In MyXmlNodeList

                                            ' This flag is reset for each QueryParameter and is
                                            ' folded into MySolutionChanged at the end of the
                                            ' iteration.
                                            Dim bParameterChanged As Boolean = False
                                            Dim MyServerPropertyNode As XmlNode
                                            Dim MyDatabasePropertyNode As XmlNode
                                            Dim MyCubePropertyNode As XmlNode

                                            ' Each property is found by its name attribute under
                                            ' QueryParameterSubstitutionMdxCommand/Properties. A
                                            ' missing path gives Nothing, which counts as not
                                            ' found unless the matching Find value is "*".
                                            MyServerPropertyNode = MyXmlNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Server']")
                                            MyDatabasePropertyNode = MyXmlNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Database']")
                                            MyCubePropertyNode = MyXmlNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Cube']")

                                            If Not MyServerPropertyNode Is Nothing Then
                                                If Not MyServerPropertyNode.Attributes Is Nothing Then
                                                    If MyServerPropertyNode.Attributes.Count > 0 Then
                                                    End If
                                                End If
                                            End If

                                            If Not MyDatabasePropertyNode Is Nothing Then
                                                If Not MyDatabasePropertyNode.Attributes Is Nothing Then
                                                    If MyDatabasePropertyNode.Attributes.Count > 0 Then
                                                    End If
                                                End If
                                            End If

                                            If Not MyCubePropertyNode Is Nothing Then
                                                If Not MyCubePropertyNode.Attributes Is Nothing Then
                                                    If MyCubePropertyNode.Attributes.Count > 0 Then
                                                    End If
                                                End If
                                            End If

                                            Dim iChangesCount As Integer = 0

                                            Dim sServerNameSearch As String = ReplaceServer
                                            Dim sDatabaseNameSearch As String = ReplaceDatabase
                                            Dim sCubeNameSearch As String = ReplaceCube
                                            ' A parameter qualifies only when all three tests
                                            ' pass. "*" matches unconditionally. Any other Find
                                            ' value is compared with the value attribute after
                                            ' ToUpper on both sides, so FindServer "SRV1" matches
                                            ' a value of "srv1". An empty Find value matches only
                                            ' an empty value.
                                            Dim bFoundServer As Boolean = False
                                            Dim bFoundDatabase As Boolean = False
                                            Dim bFoundCube As Boolean = False

                                            'on Trouve le serveur (*)
                                            If FindServer = "*" Then
                                                sServerNameSearch = "*"
                                                bFoundServer = True
                                            ElseIf Not MyServerPropertyNode Is Nothing Then
                                                If FindServer.ToUpper.Equals(MyServerPropertyNode.Attributes("value").Value.ToUpper) Then
                                                    bFoundServer = True
                                                End If
                                            End If

                                            'on Trouve la database (*)
                                            If FindDatabase = "*" Then
                                                sDatabaseNameSearch = "*"
                                                bFoundDatabase = True
                                            ElseIf Not MyDatabasePropertyNode Is Nothing Then
                                                If FindDatabase.ToUpper.Equals(MyDatabasePropertyNode.Attributes("value").Value.ToUpper) Then
                                                    bFoundDatabase = True
                                                End If
                                            End If

                                            'on Trouve la cube (*)
                                            If FindCube = "*" Then
                                                sCubeNameSearch = "*"
                                                bFoundCube = True
                                            ElseIf Not MyCubePropertyNode Is Nothing Then
                                                If FindCube.ToUpper.Equals(MyCubePropertyNode.Attributes("value").Value.ToUpper) Then
                                                    bFoundCube = True
                                                End If
                                            End If

                                            ' The rewrites below test each part again against its
                                            ' own Find value, so a "*" in Find widens the match
                                            ' but does not rewrite that part. Example: with
                                            ' FindServer "*", FindDatabase "Sales", ReplaceServer
                                            ' "srv2" and ReplaceDatabase "Sales2", every parameter
                                            ' on database Sales gets Sales2, and its server stays
                                            ' as it was.
                                            If bFoundServer AndAlso bFoundDatabase AndAlso bFoundCube Then

                                                'Changer le serveur

                                                If Not ReplaceServer = "*" Then
                                                    ' A ReplaceServer of "*" means keep the current
                                                    ' server. An empty FindServer also skips the
                                                    ' rewrite, even though it matched an empty value
                                                    ' above.
                                                    If Not FindServer = "" Then
                                                        If Not MyServerPropertyNode Is Nothing Then
                                                            If FindServer.ToUpper.Equals(MyServerPropertyNode.Attributes("value").Value.ToUpper) Then
                                                                MyServerPropertyNode.Attributes("value").Value = ReplaceServer
                                                                bParameterChanged = True
                                                            End If

                                                        End If
                                                    End If
                                                End If


                                                'Changer la database
                                                If Not ReplaceDatabase = "*" Then
                                                    If Not FindDatabase = "" Then
                                                        If Not MyDatabasePropertyNode Is Nothing Then
                                                            If FindDatabase.ToUpper.Equals(MyDatabasePropertyNode.Attributes("value").Value.ToUpper) Then
                                                                MyDatabasePropertyNode.Attributes("value").Value = ReplaceDatabase
                                                                bParameterChanged = True
                                                            End If
                                                        End If
                                                    End If
                                                End If


                                                'Changer la cube
                                                If Not ReplaceCube = "*" Then
                                                    If Not FindCube = "" Then
                                                        If Not MyCubePropertyNode Is Nothing Then
                                                            If FindCube.ToUpper.Equals(MyCubePropertyNode.Attributes("value").Value.ToUpper) Then
                                                                ' When FindCube and ReplaceCube are the same string,
                                                                ' nothing is rewritten and no change is recorded, so
                                                                ' a cube renamed to itself leaves the MDX alone.
                                                                If Not FindCube = ReplaceCube Then
                                                                    MyCubePropertyNode.Attributes("value").Value = ReplaceCube

                                                                    bParameterChanged = True


                                                                    ' The parameter's query uses the element name
                                                                    ' MDXCommand, while the panel below uses MdxCommand.
                                                                    ' XPath names are case-sensitive, so each must match
                                                                    ' its file exactly.
                                                                    Dim MyMdxCommandNode As XmlNode = MyXmlNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand")

                                                                    If Not MyMdxCommandNode Is Nothing Then
                                                                        If Not MyMdxCommandNode.ChildNodes Is Nothing Then
                                                                            If MyMdxCommandNode.ChildNodes.Count > 0 Then
                                                                                ' Only a first child whose exact type is
                                                                                ' XmlCDataSection is rewritten. Plain text content,
                                                                                ' or any other node placed first, leaves the MDX as
                                                                                ' it was.
                                                                                If MyMdxCommandNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                                    Dim MyXmlCDataSection As System.Xml.XmlCDataSection = CType(MyMdxCommandNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                                    Dim sMdxCommand As String = MyXmlCDataSection.Value
                                                                                    If Not sMdxCommand = "" Then
                                                                                        ' GetChangeCubeName receives the whole MDX text and
                                                                                        ' the new cube name. An empty result is treated as
                                                                                        ' failure, and the original text is kept.
                                                                                        sMdxCommand = GetChangeCubeName(sMdxCommand, ReplaceCube)
                                                                                        If Not sMdxCommand = "" Then
                                                                                            MyXmlCDataSection.Value = sMdxCommand
                                                                                        End If
                                                                                    End If

                                                                                End If
                                                                            End If
                                                                        End If
                                                                    End If


                                                                End If
                                                            End If
                                                        End If
                                                    End If

                                                    ' This block sits inside the ReplaceCube check, so
                                                    ' the connection string is only touched when
                                                    ' ReplaceCube is not "*". It runs whether or not the
                                                    ' cube itself matched and was renamed.
                                                    Dim MyConnectionNode As XmlNode = MyXmlNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString")

                                                    If Not MyConnectionNode Is Nothing Then
                                                        If Not MyConnectionNode.ChildNodes Is Nothing Then
                                                            If MyConnectionNode.ChildNodes.Count > 0 Then
                                                                If MyConnectionNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                    Dim MyXmlCDataSection As System.Xml.XmlCDataSection = CType(MyConnectionNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                    Dim sConnectionString As String = MyXmlCDataSection.Value
                                                                    If Not sConnectionString = "" Then

                                                                        ' A "*" on either side skips the connection-string
                                                                        ' edit, because no literal server name would be
                                                                        ' available to search for or insert.
                                                                        If Not FindServer = "*" AndAlso Not ReplaceServer = "*" Then
                                                                            ' The replace ignores case and leaves the rest of the
                                                                            ' string as it was; the key must appear exactly
                                                                            ' as "DATA SOURCE=" with no spaces. Example: "Data
                                                                            ' Source=srv1;Initial Catalog=Sales" with FindServer
                                                                            ' "srv1" and ReplaceServer "srv2" becomes "DATA
                                                                            ' SOURCE=srv2;Initial Catalog=Sales".
                                                                            sConnectionString = Replace(sConnectionString, "DATA SOURCE=" & FindServer, "DATA SOURCE=" & ReplaceServer, 1, -1, CompareMethod.Text)
                                                                        End If

                                                                        If Not sConnectionString = "" Then
                                                                            ' Editing the connection string does not set
                                                                            ' bParameterChanged. It reaches disk only when some
                                                                            ' other rewrite in the file sets MySolutionChanged.
                                                                            MyXmlCDataSection.Value = sConnectionString
                                                                        End If
                                                                    End If

                                                                End If
                                                            End If
                                                        End If
                                                    End If
                                                End If

                                            End If

                                            If bParameterChanged Then MySolutionChanged = True
                                        Next

                                    Catch ex As Exception

                                    End Try


                                End If

                                'On a un SERVER
                                Dim sServerName As String = ReplaceServer
                                Dim sDatabaseName As String = ReplaceDatabase
                                Dim sCubeName As String = ReplaceCube
                                ' The panel-level test repeats the parameter logic against the
                                ' panel's own Server, Database and Cube nodes, and sets
                                ' MySolutionChanged directly.
                                Dim bFoundServer2 As Boolean = False
                                Dim bFoundDatabase2 As Boolean = False
                                Dim bFoundCube2 As Boolean = False

                                'on Trouve le serveur (*)
                                If FindServer = "*" Then
                                    sServerName = "*"
                                    bFoundServer2 = True
                                ElseIf Not MyServerNode Is Nothing Then
                                    ' Attributes(0) throws when the node has no attributes. This
                                    ' happens outside the inner Try, so the outer Catch returns
                                    ' False, and no change made earlier in the file is written.
                                    If FindServer.ToUpper.Equals(MyServerNode.Attributes(0).Value.ToUpper) Then
                                        bFoundServer2 = True
                                    End If
                                End If

                                'on Trouve la database (*)
                                If FindDatabase = "*" Then
                                    sDatabaseName = "*"
                                    bFoundDatabase2 = True
                                ElseIf Not MyDatabaseNode Is Nothing Then
                                    If FindDatabase.ToUpper.Equals(MyDatabaseNode.Attributes(0).Value.ToUpper) Then
                                        bFoundDatabase2 = True
                                    End If
                                End If

                                'on Trouve la cube (*)
                                If FindCube = "*" Then
                                    sCubeName = "*"
                                    bFoundCube2 = True
                                ElseIf Not MyCubeNode Is Nothing Then
                                    If FindCube.ToUpper.Equals(MyCubeNode.Attributes(0).Value.ToUpper) Then
                                        bFoundCube2 = True
                                    End If
                                End If

                                ' As with parameters, a part whose Find value is "*" only widens
                                ' the match. It is rewritten only if its value literally equals
                                ' its Find value.
                                If bFoundServer2 AndAlso bFoundDatabase2 AndAlso bFoundCube2 Then

                                    'Changer le serveur

                                    If Not ReplaceServer = "*" Then
                                        If Not FindServer = "" Then
                                            If Not MyServerNode Is Nothing Then
                                                If FindServer.ToUpper.Equals(MyServerNode.Attributes(0).Value.ToUpper) Then
                                                    ' Only the first attribute is overwritten. Any other
                                                    ' attributes on the Server node stay as they were.
                                                    MyServerNode.Attributes(0).Value = ReplaceServer
                                                    MySolutionChanged = True
                                                End If

                                            End If
                                        End If
                                    End If


                                    'Changer la database
                                    If Not ReplaceDatabase = "*" Then
                                        If Not FindDatabase = "" Then
                                            If Not MyDatabaseNode Is Nothing Then
                                                ' Database matching and replacement ignore case in
                                                ' the comparison, but the new value is stored
                                                ' exactly as ReplaceDatabase is written.
                                                If FindDatabase.ToUpper.Equals(MyDatabaseNode.Attributes(0).Value.ToUpper) Then
                                                    MyDatabaseNode.Attributes(0).Value = ReplaceDatabase
                                                    MySolutionChanged = True
                                                End If
                                            End If
                                        End If
                                    End If


                                    'Changer la cube
                                    If Not ReplaceCube = "*" Then
                                        If Not FindCube = "" Then
                                            If Not MyCubeNode Is Nothing Then
                                                If FindCube.ToUpper.Equals(MyCubeNode.Attributes(0).Value.ToUpper) Then
                                                    ' A rename to the same cube string leaves both the
                                                    ' Cube node and the panel MDX untouched and records
                                                    ' no change.
                                                    If Not FindCube = ReplaceCube Then
                                                        MyCubeNode.Attributes(0).Value = ReplaceCube

                                                        MySolutionChanged = True

                                                        ' The panel's MdxCommand is a direct child of the
                                                        ' panel. It goes through GetChangeCubeName with
                                                        ' ReplaceCube, as a parameter's MDX does, and again
                                                        ' only a first CDATA child and a non-empty result
                                                        ' are used.
                                                        Dim MyMdxCommandNode As XmlNode = MyQueryDashBoardPanelList(MyQueryDashBoardPanelIndex).SelectSingleNode("MdxCommand")

                                                        If Not MyMdxCommandNode Is Nothing Then
                                                            If Not MyMdxCommandNode.ChildNodes Is Nothing Then
                                                                If MyMdxCommandNode.ChildNodes.Count > 0 Then

                                                                    If MyMdxCommandNode.ChildNodes(0).GetType Is GetType(System.Xml.XmlCDataSection) Then
                                                                        Dim MyXmlCDataSection As System.Xml.XmlCDataSection = CType(MyMdxCommandNode.ChildNodes(0), System.Xml.XmlCDataSection)
                                                                        Dim sPanelMdxCommand As String = MyXmlCDataSection.Value
                                                                        If Not sPanelMdxCommand = "" Then
                                                                            sPanelMdxCommand = GetChangeCubeName(sPanelMdxCommand, ReplaceCube)
                                                                            If Not sPanelMdxCommand = "" Then
                                                                                MyXmlCDataSection.Value = sPanelMdxCommand
                                                                            End If
                                                                        End If

                                                                    End If


                                                                End If
                                                            End If
                                                        End If

                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If

                                End If
                            Next
                        End If
                    End If
                End If
            Next

            ' All edits so far exist only in the in-memory document. Without a set flag, the file
            ' on disk is left exactly as it was.
            If MySolutionChanged Then


                ' WriteMe receives both the edited document and the repository entry. An exception
                ' from it reaches the outer Catch, so the result is False in that case.
                WriteMe(MyCubePlayerXmlDocument, MyLocalRepositoryFile)

                Return True

            Else
                Return False
            End If

        Catch ex As Exception
            ' Any exception outside the parameter loop lands here, including XML parse errors and
            ' a panel node without attributes. Edits held only in memory are then dropped.
            Return False
        End Try

        Return False

    End Function

#End Region

End Class
End Namespace
