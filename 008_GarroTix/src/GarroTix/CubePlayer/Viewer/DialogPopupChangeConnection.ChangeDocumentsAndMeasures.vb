' Repoints saved local repository files from one server, database and cube to another, using the
' dialog's FindServer, FindDatabase and FindCube values and its ReplaceServer, ReplaceDatabase and
' ReplaceCube values. Each of the three methods reads one file into a CubePlayerXmlDocument and
' walks the element layout for its kind of file: dynamic document, static report or measure. The
' first two edit attributes and CDATA text in memory and pass the document to WriteMe only when
' something changed, while the measure method passes the document and its Measure element to
' ReplaceMe. A "*" Find value matches any stored value, a "*" Replace value leaves that field
' alone, and matching ignores case. Every method catches its own exceptions and reports them as
' False, so a False result does not tell a missing file from a malformed one.
Imports System.ComponentModel
Imports System.Xml

Imports C1.Win.C1FlexGrid
Imports GarroTix.FileLibrary
Imports GarroTix.CubePlayer.Viewer.ApplicationConstants
Imports GarroTix.CubePlayer.Viewer.XMLConstants
Imports GarroTix.Connectors.ADOMD_Constants
Imports GarroTix.Connectors.SharedConstants
Imports GarroTix.Common.types
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Connectors
Imports GarroTix.Utility
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Connectors.MSOlap80.AdomdInterop
Imports GarroTix.WinForms


Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Repoints a saved dynamic document from FindServer/FindDatabase/FindCube to
    ''' ReplaceServer/ReplaceDatabase/ReplaceCube. Editors and their query parameters are changed
    ''' only when all three Find values match, with "*" matching anything. Document panels are
    ''' matched field by field. Returns True only when the file was written.
    ''' </summary>
    Private Function ChangeLocalDynamicDocument(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean
        ' The whole body sits in one Try whose Catch is empty. Any exception, including one thrown
        ' after some elements were already edited, drops to the final Return False, and the edited
        ' in-memory document is discarded without being written.
        Try
            ' A file that no longer exists counts as "not changed" rather than as an error.
            If File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If
            Dim ChangeDone As Boolean = False
            ' ChangeDone decides the final write for the whole file. ChangeToDafaultDone is a flag
            ' for one query parameter at a time, and it is merged into ChangeDone at the end of
            ' that parameter's pass.
            Dim ChangeToDafaultDone As Boolean = False

            Dim VirtualErrorInfo As MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing

            Dim DocumentString As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, VirtualErrorInfo)
            ' An unreadable or empty file returns False before any parsing is attempted.
            If (DocumentString = "") Then
                Return False
            End If

            ' Editing happens on the in-memory document, so nothing reaches disk until WriteMe.
            Dim doc As New Orion.Core.CubePlayerXmlDocument
            ' LoadXml throws on text that is not well-formed XML. That exception reaches the outer
            ' Catch, so a corrupt file gives False and is never rewritten.
            doc.LoadXml(DocumentString)

            Dim DefaultNode As Xml.XmlNode
            ' GetElementsByTagName searches the whole tree. Only the first QueryDynamicDocument
            ' found is processed.
            Dim NodeList As XmlNodeList = doc.GetElementsByTagName("QueryDynamicDocument")
            If (NodeList.Count <= 0) Then
                Return False
            End If
            DefaultNode = NodeList.Item(0)
            If (DefaultNode.Name <> "QueryDynamicDocument") Then
                Return False
            End If
            ' A QueryDynamicDocument element with no child nodes at all is treated as having
            ' nothing to change, and the method returns before looking for Editors or Documents.
            If (DefaultNode.ChildNodes.Count <= 0) Then
                Return False
            End If

            Dim DocumentsNode As XmlNode
            Dim EditorsNode As XmlNode

            ' Both lookups take only direct children of the QueryDynamicDocument element. Editors
            ' or Documents elements nested deeper are not found, and a missing Documents element
            ' only skips the panel pass further down.
            EditorsNode = DefaultNode.SelectSingleNode("Editors")
            DocumentsNode = DefaultNode.SelectSingleNode("Documents")

            ' EditorsNode is not checked for Nothing. A document without Editors ends in the Catch
            ' below.
            If (EditorsNode.ChildNodes.Count > 0) Then
                Dim QueryEditorNodeList As XmlNodeList
                Dim QueryEditorNumber As Integer

                ' Only direct QueryEditor children of Editors are walked. Each editor is handled
                ' in two stages: first its query parameters, then its own Server, Database and
                ' Cube elements. The two stages edit separate nodes, so neither stage's matching
                ' sees the other's rewrites, and their order does not change the result.
                QueryEditorNodeList = EditorsNode.SelectNodes("QueryEditor")
                If (QueryEditorNodeList.Count > 0) Then
                    For QueryEditorNumber = 0 To QueryEditorNodeList.Count - 1
                        'For each Query Editor
                        Dim ServerNode As Xml.XmlNode
                        Dim DatabaseNode As Xml.XmlNode
                        Dim CubeNode As Xml.XmlNode

                        Dim QueryParametersNode As Xml.XmlNode

                        ' The editor's own Server, Database and Cube elements are read later by
                        ' attribute index 0 rather than by attribute name. The parameter Property
                        ' elements, by contrast, are read through their "value" attribute.
                        ServerNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("Server")
                        DatabaseNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("Database")
                        CubeNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("Cube")
                        ' QueryParameters is optional. When it is absent, the editor goes straight
                        ' to the check on its own Server, Database and Cube elements.
                        QueryParametersNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryParameters")

                        Dim QueryEditorDatabaseNode As XmlNode
                        Dim QueryEditorCubeNode As XmlNode

                        QueryEditorDatabaseNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("Database")
                        QueryEditorCubeNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("Cube")

                        If (QueryParametersNode IsNot Nothing) Then
                            ' A failure on any parameter, such as a Property without a "value"
                            ' attribute, ends the loop over the remaining parameters of this
                            ' editor. The editor-level update below still runs.
                            Try
                                Dim QueryParameterNodeList As XmlNodeList
                                ' Only direct QueryParameter children are taken. An empty list
                                ' means the loop body never runs and nothing is changed for this
                                ' editor's parameters.
                                QueryParameterNodeList = QueryParametersNode.SelectNodes("QueryParameter")

                                For Each QueryParameterNode As XmlNode In QueryParameterNodeList
                                    ' Reset for each parameter. A parameter it marks changed
                                    ' sets ChangeDone, which alone decides whether the file is
                                    ' saved at the end.
                                    ChangeToDafaultDone = False

                                    Dim QueryParameterServerNode As XmlNode
                                    Dim QueryParameterDatabaseNode As XmlNode
                                    Dim QueryParameterCubeNode As XmlNode

                                    ' Each parameter carries its own Server, Database and Cube as
                                    ' Property elements, identified by their name attribute. The
                                    ' matching below reads their "value" attribute.
                                    QueryParameterServerNode = QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Server']")
                                    QueryParameterDatabaseNode = QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Database']")
                                    QueryParameterCubeNode = QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/Properties/Property[@name='Cube']")

                                    If ((QueryParameterServerNode IsNot Nothing) AndAlso (QueryParameterServerNode.Attributes IsNot Nothing) AndAlso (QueryParameterServerNode.Attributes.Count > 0)) Then
                                    End If
                                    If ((QueryParameterDatabaseNode IsNot Nothing) AndAlso (QueryParameterDatabaseNode.Attributes IsNot Nothing) AndAlso (QueryParameterDatabaseNode.Attributes.Count > 0)) Then
                                    End If
                                    If ((QueryParameterCubeNode IsNot Nothing) AndAlso (QueryParameterCubeNode.Attributes IsNot Nothing) AndAlso (QueryParameterCubeNode.Attributes.Count > 0)) Then
                                    End If

                                    Dim QueryParameterNumber As Integer
                                    QueryParameterNumber = 0
                                    Dim ChangeToServer As String
                                    Dim ChangeToDatabase As String
                                    Dim ChangeToCube As String
                                    Dim FoundToChangeServer As Boolean

                                    Dim FoundToChangeDatabase As Boolean
                                    Dim FoundToChangeCube As Boolean

                                    ChangeToServer = ReplaceServer
                                    ChangeToDatabase = ReplaceDatabase
                                    ChangeToCube = ReplaceCube

                                    FoundToChangeServer = False
                                    FoundToChangeDatabase = False
                                    FoundToChangeCube = False

                                    ' Matching phase. A field matches when its Find value is "*"
                                    ' or equals the stored value ignoring case. A missing Property
                                    ' element makes that field fail, so a parameter without a Cube
                                    ' property never matches unless FindCube is "*". An empty Find
                                    ' value matches only an empty stored value.
                                    If (FindServer = "*") Then
                                        ChangeToServer = "*"
                                        FoundToChangeServer = True
                                    Else
                                        If ((QueryParameterServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(QueryParameterServerNode.Attributes("value").Value.ToUpper))) Then
                                            FoundToChangeServer = True
                                        End If
                                    End If
                                    If (FindDatabase = "*") Then
                                        ChangeToDatabase = "*"
                                        FoundToChangeDatabase = True
                                    Else
                                        If ((QueryParameterDatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(QueryParameterDatabaseNode.Attributes("value").Value.ToUpper))) Then
                                            FoundToChangeDatabase = True
                                        End If
                                    End If
                                    If (FindCube = "*") Then
                                        ChangeToCube = "*"
                                        FoundToChangeCube = True
                                    Else
                                        If ((QueryParameterCubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(QueryParameterCubeNode.Attributes("value").Value.ToUpper))) Then
                                            FoundToChangeCube = True
                                        End If
                                    End If

                                    ' For example, take FindServer "SRV1", FindDatabase "*" and
                                    ' FindCube "Sales". A parameter holding "srv1", "Budget" and
                                    ' "SALES" matches on all three fields. The same parameter on
                                    ' server "srv2" fails on the server, and nothing in it is
                                    ' touched, including its MDX and connection string.
                                    If (FoundToChangeServer = True) AndAlso (FoundToChangeDatabase = True) AndAlso (FoundToChangeCube = True) Then
                                        'We found something to change
                                        'Change to default but only if not "*"
                                        If (ReplaceServer <> "*") Then
                                            ' Matching and rewriting are separate steps. A "*" in
                                            ' Find lets the field match any value. The field
                                            ' itself is rewritten only when Find equals its
                                            ' current value (ignoring case). So with FindServer
                                            ' "*", FindDatabase "Sales" and ReplaceDatabase
                                            ' "Sales2", the server is left as it is and only the
                                            ' database is renamed.
                                            If ((FindServer <> "") AndAlso (QueryParameterServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(QueryParameterServerNode.Attributes("value").Value.ToUpper))) Then
                                                ' Only the "value" attribute is replaced. The
                                                ' Property element and its name attribute stay as
                                                ' they are, so the @name lookups above still find it
                                                ' on a later run.
                                                QueryParameterServerNode.Attributes("value").Value = ReplaceServer
                                                ChangeToDafaultDone = True
                                            End If
                                        End If
                                        ' A ReplaceDatabase of "*" keeps every stored database,
                                        ' even when FindDatabase matched. An empty FindDatabase
                                        ' never leads to a rewrite, because the guard below
                                        ' requires a non-empty Find value, even though an empty
                                        ' Find value can pass the matching phase.
                                        If (ReplaceDatabase <> "*") Then
                                            If ((FindDatabase <> "") AndAlso (QueryParameterDatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(QueryParameterDatabaseNode.Attributes("value").Value.ToUpper))) Then
                                                QueryParameterDatabaseNode.Attributes("value").Value = ReplaceDatabase
                                                ChangeToDafaultDone = True
                                            End If
                                        End If
                                        If (ReplaceCube <> "*") Then
                                            ' The cube is skipped when FindCube and ReplaceCube
                                            ' are the same string. This comparison is
                                            ' case-sensitive, so "sales" to "Sales" still counts
                                            ' as a rename and rewrites the MDX.
                                            If ((FindCube <> "") AndAlso (QueryParameterCubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(QueryParameterCubeNode.Attributes("value").Value.ToUpper)) AndAlso (FindCube <> ReplaceCube)) Then
                                                ' For example, with FindCube "Sales", ReplaceCube
                                                ' "Sales2" and a stored "SALES", the match passes
                                                ' and the attribute becomes "Sales2". The
                                                ' parameter's MDX text is then handed to
                                                ' GetChangeCubeName below.
                                                QueryParameterCubeNode.Attributes("value").Value = ReplaceCube
                                                ChangeToDafaultDone = True

                                                Dim MDXCommandNode As Xml.XmlNode
                                                ' Only a command whose first child is a CDATA
                                                ' section is updated. A command stored as plain text
                                                ' keeps the old cube name.
                                                If ((QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand") IsNot Nothing) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand").ChildNodes IsNot Nothing) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand").ChildNodes.Count > 0) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand").ChildNodes(0).GetType Is GetType(XmlCDataSection))) Then
                                                    MDXCommandNode = QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/MDXCommand")

                                                    Dim CData As Xml.XmlCDataSection
                                                    ' The exact-type check above ensures that the first
                                                    ' child is a CDATA section, so this narrowing
                                                    ' assignment from XmlNode succeeds.
                                                    CData = MDXCommandNode.ChildNodes(0)
                                                    Dim Value As String = CData.Value
                                                    ' An empty CDATA section is left alone without
                                                    ' calling GetChangeCubeName. GetChangeCubeName
                                                    ' receives only the query text and ReplaceCube, not
                                                    ' FindCube, so how the old name is found inside the
                                                    ' text is decided by that method.
                                                    If (Value <> "") Then
                                                        ' An empty result from GetChangeCubeName leaves the
                                                        ' CDATA text unchanged.
                                                        Value = GetChangeCubeName(Value, ReplaceCube)
                                                        If (Value <> "") Then
                                                            CData.Value = Value
                                                        End If
                                                    End If
                                                End If
                                            End If
                                            ' Rewrites the parameter's connection string whenever
                                            ' all three matched and ReplaceCube is not "*". This
                                            ' happens whether or not the cube value above was
                                            ' changed, and whether or not the server value was.
                                            Dim ConnectionStringNode As Xml.XmlNode
                                            ' The same first-child CDATA rule as for the MDX
                                            ' command applies here. A connection string stored as
                                            ' plain text, or an empty ConnectionString element, is
                                            ' skipped. This rewrite does not set
                                            ' ChangeToDafaultDone.
                                            If ((QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString") IsNot Nothing) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString").ChildNodes IsNot Nothing) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString").ChildNodes.Count > 0) AndAlso (QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString").ChildNodes(0).GetType Is GetType(XmlCDataSection))) Then
                                                ConnectionStringNode = QueryParameterNode.SelectSingleNode("QueryParameterSubstitutionMdxCommand/ConnectionString")

                                                Dim CData As XmlCDataSection = ConnectionStringNode.ChildNodes(0)
                                                Dim Value As String = CData.Value
                                                If (Value <> "") Then
                                                    If (FindServer <> "*") AndAlso (ReplaceServer <> "*") Then
                                                        ' When neither FindServer nor ReplaceServer is "*", the
                                                        ' data source is replaced, ignoring case; the rest of
                                                        ' the string stays. For example, with FindServer "srv1" and
                                                        ' ReplaceServer "srv2", "Provider=MSOLAP;Data
                                                        ' Source=srv1;" becomes "Provider=MSOLAP;DATA
                                                        ' SOURCE=srv2;".
                                                        Value = Replace(Value, "DATA SOURCE=" & FindServer, "DATA SOURCE=" & ReplaceServer, 1, -1, CompareMethod.Text)
                                                    End If
                                                    ' Value cannot be empty at this point, because empty
                                                    ' text was excluded above and Replace returns the
                                                    ' input unchanged when the data source is not found.
                                                    ' So the text is written back whether or not it
                                                    ' changed, including when FindServer or
                                                    ' ReplaceServer is "*".
                                                    If (Value <> "") Then
                                                        CData.Value = Value
                                                    End If
                                                End If
                                            End If
                                        End If
                                    End If
                                    ' Only the attribute rewrites of Server, Database or Cube set
                                    ' ChangeToDafaultDone. An exception inside a parameter skips
                                    ' this line. That parameter's earlier edits stay in the
                                    ' document, but they are saved only if some other edit in the
                                    ' file sets ChangeDone.
                                    If (ChangeToDafaultDone = True) Then
                                        ChangeDone = True
                                    End If
                                Next
                            Catch ex As Exception
                            End Try
                        End If

                        ' Always runs. It applies the same all-three match to the editor's own
                        ' Server, Database and Cube elements.
                        If (True) Then

                            Dim ChangeToServer As String
                            Dim ChangeToDatabase As String
                            Dim ChangeToCube As String
                            Dim FoundToChangeServer As Boolean

                            Dim FoundToChangeDatabase As Boolean
                            Dim FoundToChangeCube As Boolean

                            ChangeToServer = ReplaceServer
                            ChangeToDatabase = ReplaceDatabase
                            ChangeToCube = ReplaceCube

                            FoundToChangeServer = False
                            FoundToChangeDatabase = False
                            FoundToChangeCube = False

                            ' These checks read Attributes(0) on each element, and they sit
                            ' outside the inner Try. An element with no attributes therefore
                            ' throws into the outer Catch, which makes the method return False,
                            ' and no part of the file is written, even edits made to earlier
                            ' editors.
                            If (FindServer = "*") Then
                                ChangeToServer = "*"
                                FoundToChangeServer = True
                            Else
                                ' Compares against the element's first attribute, whatever its
                                ' name.
                                If ((ServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(ServerNode.Attributes(0).Value.ToUpper))) Then
                                    FoundToChangeServer = True
                                End If
                            End If
                            If (FindDatabase = "*") Then
                                ChangeToDatabase = "*"
                                FoundToChangeDatabase = True
                            Else
                                If ((DatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(DatabaseNode.Attributes(0).Value.ToUpper))) Then
                                    FoundToChangeDatabase = True
                                End If
                            End If
                            If (FindCube = "*") Then
                                ChangeToCube = "*"
                                FoundToChangeCube = True
                            Else
                                If ((CubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(CubeNode.Attributes(0).Value.ToUpper))) Then
                                    FoundToChangeCube = True
                                End If
                            End If

                            ' Unlike the parameter pass, edits here set ChangeDone directly. For
                            ' example, with FindServer "*" and ReplaceServer "NEW", the server
                            ' passes the matching phase. However, the rewrite guard then compares
                            ' "*" with the stored value, so the server is rewritten only if it is
                            ' literally "*".
                            If (FoundToChangeServer = True) AndAlso (FoundToChangeDatabase = True) AndAlso (FoundToChangeCube = True) Then
                                'We found something to change
                                'Change to default but only if not "*"
                                If (ReplaceServer <> "*") Then
                                    If (FindServer <> "") AndAlso (ServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(ServerNode.Attributes(0).Value.ToUpper)) Then
                                        ' This writes to whichever attribute comes first on the
                                        ' element, which is the same attribute that was read
                                        ' during matching. The attribute's name is neither checked
                                        ' nor changed.
                                        ServerNode.Attributes(0).Value = ReplaceServer
                                        ChangeDone = True
                                    End If
                                End If
                                If (ReplaceDatabase <> "*") Then
                                    If (FindDatabase <> "") AndAlso (DatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(DatabaseNode.Attributes(0).Value.ToUpper)) Then
                                        DatabaseNode.Attributes(0).Value = ReplaceDatabase
                                        ChangeDone = True
                                    End If
                                End If
                                If (ReplaceCube <> "*") Then
                                    ' Renaming the cube also rewrites the editor's QueryCommand
                                    ' text, so the query keeps naming the cube the editor now
                                    ' points at.
                                    If (FindCube <> "") AndAlso (CubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(CubeNode.Attributes(0).Value.ToUpper) AndAlso (FindCube <> ReplaceCube)) Then
                                        CubeNode.Attributes(0).Value = ReplaceCube
                                        ChangeDone = True

                                        Dim QueryCommandNode As Xml.XmlNode
                                        ' QueryCommand is a direct child of the editor and is
                                        ' looked up again for each test. Only a CDATA first child
                                        ' is considered. Empty text is not passed to
                                        ' GetChangeCubeName, and an empty result from that call
                                        ' keeps the old query text.
                                        If ((QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryCommand") IsNot Nothing) AndAlso (QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryCommand").ChildNodes IsNot Nothing) AndAlso (QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryCommand").ChildNodes.Count > 0) AndAlso (QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryCommand").ChildNodes(0).GetType Is GetType(XmlCDataSection))) Then
                                            QueryCommandNode = QueryEditorNodeList(QueryEditorNumber).SelectSingleNode("QueryCommand")

                                            Dim CData As XmlCDataSection = QueryCommandNode.ChildNodes(0)
                                            Dim Value As String = CData.Value
                                            If (Value <> "") Then
                                                Value = GetChangeCubeName(Value, ReplaceCube)
                                                If (Value <> "") Then
                                                    CData.Value = Value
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

            ' Panels are not gated on an all-three match. Each field is replaced on its own when
            ' it equals its Find value. For example, with FindServer "A" and FindDatabase "X", a
            ' panel on server "A" with database "Y" still gets its server rewritten.
            If DocumentsNode IsNot Nothing Then
                ' Documents is optional, unlike Editors. When it is absent, the panel pass is
                ' skipped and the save decision rests on the editor edits alone.
                If (DocumentsNode.ChildNodes.Count > 0) Then
                    Dim QueryDocumentNodeList As XmlNodeList
                    Dim QueryDocumentNumber As Integer

                    ' The walk goes QueryDocument, then QueryDocumentGroups/QueryDocumentGroup,
                    ' then QueryDocumentPanels/QueryDocumentPanel. Server, Database and Cube are
                    ' direct children of each panel, and each one is read and written through
                    ' attribute index 0.
                    QueryDocumentNodeList = DocumentsNode.SelectNodes("QueryDocument")
                    If (QueryDocumentNodeList.Count > 0) Then
                        For QueryDocumentNumber = 0 To QueryDocumentNodeList.Count - 1
                            ' A QueryDocument without QueryDocumentGroups, or a group without
                            ' QueryDocumentPanels, throws here. The outer Catch then returns False
                            ' and nothing is written.
                            Dim newnewList As XmlNodeList = QueryDocumentNodeList(QueryDocumentNumber).SelectSingleNode("QueryDocumentGroups").SelectNodes("QueryDocumentGroup")
                            If newnewList.Count > 0 Then
                                For QueryDocumentGroupNumber As Integer = 0 To newnewList.Count - 1
                                    Dim newList As XmlNodeList = newnewList(QueryDocumentGroupNumber).SelectSingleNode("QueryDocumentPanels").SelectNodes("QueryDocumentPanel")

                                    If newList.Count > 0 Then
                                        For QueryDocumentPanelNumber As Integer = 0 To newList.Count - 1

                                            Dim ServerNode As XmlNode = newList(QueryDocumentPanelNumber).SelectSingleNode("Server")
                                            Dim DatabaseNode As XmlNode = newList(QueryDocumentPanelNumber).SelectSingleNode("Database")
                                            Dim CubeNode As XmlNode = newList(QueryDocumentPanelNumber).SelectSingleNode("Cube")
                                            ' A ReplaceServer of "*" leaves the panel's server
                                            ' alone. Otherwise the server is rewritten only when
                                            ' FindServer is non-empty and equals the stored value
                                            ' ignoring case, so a FindServer of "*" rewrites only
                                            ' a server stored as "*".
                                            If (ReplaceServer <> "*") Then
                                                If (FindServer <> "") AndAlso (ServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(ServerNode.Attributes(0).Value.ToUpper)) Then
                                                    ServerNode.Attributes(0).Value = ReplaceServer
                                                    ChangeDone = True
                                                End If
                                            End If
                                            If (ReplaceDatabase <> "*") Then
                                                If (FindDatabase <> "") AndAlso (DatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(DatabaseNode.Attributes(0).Value.ToUpper)) Then
                                                    DatabaseNode.Attributes(0).Value = ReplaceDatabase
                                                    ChangeDone = True
                                                End If
                                            End If
                                            If (ReplaceCube <> "*") Then
                                                ' The cube is renamed only when FindCube and
                                                ' ReplaceCube differ as case-sensitive strings. With
                                                ' FindCube "Sales" and ReplaceCube "Sales", the
                                                ' panel and its MDX stay unchanged even though the
                                                ' stored cube matches.
                                                If (FindCube <> "") AndAlso (CubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(CubeNode.Attributes(0).Value.ToUpper) AndAlso (FindCube <> ReplaceCube)) Then
                                                    CubeNode.Attributes(0).Value = ReplaceCube
                                                    ChangeDone = True

                                                    ' The panel's MDX is only touched after its cube was
                                                    ' renamed, using the same CDATA rule as the editors.
                                                    Dim MDXCommandNode As XmlNode = newList(QueryDocumentPanelNumber).SelectSingleNode("MdxCommand")
                                                    ' Here the element is named MdxCommand and is a
                                                    ' direct child of the panel. The editor parameters
                                                    ' use MDXCommand under
                                                    ' QueryParameterSubstitutionMdxCommand instead, and
                                                    ' XPath names are case-sensitive, so the two lookups
                                                    ' are not interchangeable.
                                                    If ((MDXCommandNode IsNot Nothing) AndAlso (MDXCommandNode.ChildNodes IsNot Nothing) AndAlso (MDXCommandNode.ChildNodes.Count > 0) AndAlso (MDXCommandNode.ChildNodes(0).GetType Is GetType(XmlCDataSection))) Then
                                                        Dim MDXCommandCData As XmlCDataSection = MDXCommandNode.ChildNodes(0)
                                                        Dim Value As String = MDXCommandCData.Value
                                                        If (Value <> "") Then
                                                            Value = GetChangeCubeName(Value, ReplaceCube)
                                                            If (Value <> "") Then
                                                                MDXCommandCData.Value = Value
                                                            End If
                                                        End If
                                                    End If
                                                End If
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                End If
            End If

            ' The file is written only when an editor or panel element changed. A document that
            ' matched nothing is left on disk untouched.
            If (ChangeDone = True) Then
                ' WriteMe receives the whole edited document together with the repository entry.
                ' True is returned only after WriteMe completes, because an exception from it goes
                ' to the Catch and ends in False.
                WriteMe(doc, MyLocalRepositoryFile)
                Return (True)
            End If
        Catch ex As Exception
        End Try
        ' This line is reached when nothing was changed, or after any exception was caught
        ' anywhere in the method.
        Return (False)

    End Function
    ''' <summary>
    ''' Same matching rules as the dynamic-document editors, applied to every panel of every static
    ''' report. Returns True only when the file was written.
    ''' </summary>
    Private Function ChangeLocalStaticReport(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean
        Try
            ' The early exits match the dynamic-document method. A missing file, empty text,
            ' malformed XML, or a StaticReport element without children each give False before
            ' anything is edited.
            If File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeDone As Boolean = False
            Dim VirtualErrorInfo As MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim DocumentString As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, VirtualErrorInfo)
            If (DocumentString = "") Then
                Return False
            End If
            Dim doc As New Orion.Core.CubePlayerXmlDocument
            doc.LoadXml(DocumentString)

            Dim DefaultNode As Xml.XmlNode
            ' The first StaticReport element anywhere in the tree, in document order, is the root
            ' of the walk. Any further StaticReport elements in the file are ignored.
            Dim NodeList As XmlNodeList = doc.GetElementsByTagName("StaticReport")
            If (NodeList.Count <= 0) Then
                Return False
            End If
            DefaultNode = NodeList.Item(0)
            If (DefaultNode.Name <> "StaticReport") Then
                Return False
            End If
            If (DefaultNode.ChildNodes.Count <= 0) Then
                Return False
            End If

            Dim AreaNodeList As XmlNodeList


            ' Only direct QueryStaticReports children are collected. When there are none, the loop
            ' below does not run, ChangeDone stays False, and the method returns False at the end.
            AreaNodeList = DefaultNode.SelectNodes("QueryStaticReports")

            ' A file can hold several QueryStaticReports areas. Each one is walked.
            For AreaNodeListCounter As Integer = 0 To AreaNodeList.Count - 1
                Dim QueryStaticReportNodeList As XmlNodeList = AreaNodeList(AreaNodeListCounter).SelectNodes("QueryStaticReport")
                If (QueryStaticReportNodeList.Count > 0) Then
                    For QueryStaticReportNodeListNumber As Integer = 0 To QueryStaticReportNodeList.Count - 1
                        Dim QueryStaticReportGroupsNode As XmlNode = QueryStaticReportNodeList(QueryStaticReportNodeListNumber).SelectSingleNode("QueryStaticReportGroups")
                        ' A report without groups, or with an empty group list, stops the whole
                        ' method with False. Edits already made to earlier reports in this file
                        ' are not written.
                        If (QueryStaticReportGroupsNode Is Nothing) Then
                            Return False
                        End If
                        Dim QueryStaticReportGroupNodeList As XmlNodeList = QueryStaticReportGroupsNode.SelectNodes("QueryStaticReportGroup")
                        If (QueryStaticReportGroupNodeList.Count <= 0) Then
                            Return False
                        End If
                        For QueryStaticReportGroupNumber As Integer = 0 To QueryStaticReportGroupNodeList.Count - 1
                            ' The full walk goes QueryStaticReports, then QueryStaticReport, then
                            ' QueryStaticReportGroups/QueryStaticReportGroup, then
                            ' QueryStaticReportPanels/QueryStaticReportPanel. The Server, Database
                            ' and Cube elements sit directly under each panel.
                            Dim QueryStaticReportPanelsNode As XmlNode = QueryStaticReportGroupNodeList(QueryStaticReportGroupNumber).SelectSingleNode("QueryStaticReportPanels")
                            ' Unlike the groups above, a group with no panels is simply skipped.
                            If (QueryStaticReportPanelsNode IsNot Nothing) Then
                                Dim QueryStaticReportPanelNodeList As XmlNodeList = QueryStaticReportPanelsNode.SelectNodes("QueryStaticReportPanel")
                                If ((QueryStaticReportPanelNodeList IsNot Nothing) AndAlso (QueryStaticReportPanelNodeList.Count > 0)) Then
                                    For QueryStaticReportPanelNumber As Integer = 0 To QueryStaticReportPanelNodeList.Count - 1
                                        ' Each panel is matched on its own, so one report can mix
                                        ' panels that are changed with panels that are not. An
                                        ' element here without attributes throws on Attributes(0).
                                        ' The Catch then returns False, and nothing from this file
                                        ' is written.
                                        Dim ServerNode As XmlNode = QueryStaticReportPanelNodeList(QueryStaticReportPanelNumber).SelectSingleNode("Server")
                                        Dim DatabaseNode As XmlNode = QueryStaticReportPanelNodeList(QueryStaticReportPanelNumber).SelectSingleNode("Database")
                                        Dim CubeNode As XmlNode = QueryStaticReportPanelNodeList(QueryStaticReportPanelNumber).SelectSingleNode("Cube")

                                        Dim ChangeToServer As String
                                        Dim ChangeToDatabase As String
                                        Dim ChangeToCube As String
                                        Dim FoundToChangeServer As Boolean

                                        Dim FoundToChangeDatabase As Boolean
                                        Dim FoundToChangeCube As Boolean

                                        ChangeToServer = ReplaceServer
                                        ChangeToDatabase = ReplaceDatabase
                                        ChangeToCube = ReplaceCube

                                        FoundToChangeServer = False
                                        FoundToChangeDatabase = False
                                        FoundToChangeCube = False

                                        ' An empty Find value matches only an empty stored value.
                                        ' A missing Server, Database or Cube element fails its
                                        ' field unless the Find value for that field is "*".
                                        If (FindServer = "*") Then
                                            ChangeToServer = "*"
                                            FoundToChangeServer = True
                                        Else
                                            ' Compares against the first attribute of each
                                            ' element, whatever its name.
                                            If ((ServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(ServerNode.Attributes(0).Value.ToUpper))) Then
                                                FoundToChangeServer = True
                                            End If
                                        End If
                                        If (FindDatabase = "*") Then
                                            ChangeToDatabase = "*"
                                            FoundToChangeDatabase = True
                                        Else
                                            If ((DatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(DatabaseNode.Attributes(0).Value.ToUpper))) Then
                                                FoundToChangeDatabase = True
                                            End If
                                        End If
                                        If (FindCube = "*") Then
                                            ChangeToCube = "*"
                                            FoundToChangeCube = True
                                        Else
                                            If ((CubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(CubeNode.Attributes(0).Value.ToUpper))) Then
                                                FoundToChangeCube = True
                                            End If
                                        End If

                                        ' For example, take FindServer "*", FindDatabase "Sales",
                                        ' FindCube "*", ReplaceDatabase "Sales2", and
                                        ' ReplaceServer and ReplaceCube both "*". Every panel on
                                        ' database "SALES" matches, only its database becomes
                                        ' "Sales2", and its server, cube and MDX stay as they
                                        ' were.
                                        If (FoundToChangeServer = True) AndAlso (FoundToChangeDatabase = True) AndAlso (FoundToChangeCube = True) Then
                                            'We found something to change
                                            'Change to default but only if not "*"
                                            If (ReplaceServer <> "*") Then
                                                If (FindServer <> "") AndAlso (ServerNode IsNot Nothing) AndAlso (FindServer.ToUpper.Equals(ServerNode.Attributes(0).Value.ToUpper)) Then
                                                    ServerNode.Attributes(0).Value = ReplaceServer
                                                    ChangeDone = True
                                                End If
                                            End If
                                            If (ReplaceDatabase <> "*") Then
                                                If (FindDatabase <> "") AndAlso (DatabaseNode IsNot Nothing) AndAlso (FindDatabase.ToUpper.Equals(DatabaseNode.Attributes(0).Value.ToUpper)) Then
                                                    DatabaseNode.Attributes(0).Value = ReplaceDatabase
                                                    ChangeDone = True
                                                End If
                                            End If
                                            If (ReplaceCube <> "*") Then
                                                ' As in the dynamic document, the cube is renamed
                                                ' only when FindCube is non-empty, matches the
                                                ' stored cube ignoring case, and differs from
                                                ' ReplaceCube as a case-sensitive string.
                                                If (FindCube <> "") AndAlso (CubeNode IsNot Nothing) AndAlso (FindCube.ToUpper.Equals(CubeNode.Attributes(0).Value.ToUpper) AndAlso (FindCube <> ReplaceCube)) Then
                                                    CubeNode.Attributes(0).Value = ReplaceCube
                                                    ChangeDone = True

                                                    ' After a cube rename, the panel's MDX is rewritten
                                                    ' so it names the new cube. Only a CDATA first child
                                                    ' is updated, and an empty GetChangeCubeName result
                                                    ' keeps the old text.
                                                    Dim MdxCommandNode As XmlNode = QueryStaticReportPanelNodeList(QueryStaticReportPanelNumber).SelectSingleNode("MdxCommand")
                                                    If ((MdxCommandNode IsNot Nothing) AndAlso (MdxCommandNode.ChildNodes IsNot Nothing) AndAlso (MdxCommandNode.ChildNodes.Count > 0) AndAlso (MdxCommandNode.ChildNodes(0).GetType Is GetType(XmlCDataSection))) Then
                                                        Dim CData As XmlCDataSection
                                                        CData = MdxCommandNode.ChildNodes(0)
                                                        Dim Value As String = CData.Value
                                                        If (Value <> "") Then
                                                            Value = GetChangeCubeName(Value, ReplaceCube)
                                                            If (Value <> "") Then
                                                                CData.Value = Value
                                                            End If
                                                        End If
                                                    End If

                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        Next
                    Next
                End If
            Next

            ' Written only when at least one panel field changed.
            If (ChangeDone = True) Then
                ' WriteMe receives the whole document, so edits to every area, report and panel in
                ' this file are saved together in one write.
                WriteMe(doc, MyLocalRepositoryFile)
                Return (True)
            End If
        Catch ex As Exception
            ' Any exception, from parsing through to WriteMe, ends here as False. A partly edited
            ' document is dropped without being written.
            Return (False)
        End Try
        Return (False)
    End Function
    ''' <summary>
    ''' Checks that the file holds a non-empty Measure element, then hands the document to
    ''' ReplaceMe.
    ''' </summary>
    Private Function ChangeLocalMeasure(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean
        ' A missing file, empty text, malformed XML, or a Measure element without child nodes each
        ' return False without calling ReplaceMe.
        Try
            If File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeDone As Boolean = False
            Dim VirtualErrorInfo As MSOlap80.ErrorInfo.VirtualErrorInfoBase = Nothing
            Dim DocumentString As String = GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions.XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, VirtualErrorInfo)
            If (DocumentString = "") Then
                Return (False)
            End If

            Dim doc As New Orion.Core.CubePlayerXmlDocument
            doc.LoadXml(DocumentString)

            Dim DefaultNode As Xml.XmlNode
            ' Only the first Measure element in the document is considered.
            Dim NodeList As XmlNodeList = doc.GetElementsByTagName("Measure")
            If (NodeList.Count <= 0) Then
                Return (False)
            End If
            DefaultNode = NodeList.Item(0)
            If (DefaultNode.Name <> "Measure") Then
                Return (False)
            End If
            ' ChildNodes counts text nodes as well as elements, so a Measure element that holds
            ' only text still passes this check.
            If (DefaultNode.ChildNodes.Count <= 0) Then
                Return (False)
            End If


            Dim ServerNode As XmlNode
            Dim DatabaseNode As XmlNode
            Dim CubeNode As XmlNode

            ServerNode = DefaultNode.SelectSingleNode("Server")
            DatabaseNode = DefaultNode.SelectSingleNode("Database")
            CubeNode = DefaultNode.SelectSingleNode("Cube")

            ' ReplaceMe receives the document, the Measure element and the repository entry. Any
            ' matching, editing and saving for a measure file is therefore done inside that call
            ' rather than in this method.
            ReplaceMe(doc, DefaultNode, MyLocalRepositoryFile)
            ' ChangeDone is never set in this method, so this path returns False whatever
            ' ReplaceMe does.
            Return ChangeDone

        Catch ex As Exception
            ' An exception from reading, parsing or ReplaceMe is turned into False here.
            Return (False)
        End Try
        Return (False)

    End Function
End Class
End Namespace
