' Rewrites the server, database and cube stored in local repository XML files so they point at a
' new connection, using the dialog's Find and Replace values. Three recursive tree walks pick
' checked nodes and hand each tagged file to a per-type function chosen by its file type or, for
' repository definitions, its extension. Each per-type function here reads and parses the file and
' locates the connection fields for its format: child positions, first attributes or CDATA
' sections. It requires all three Find values to match case-insensitively or be "*", overwrites
' the fields its rules allow, and saves through WriteMe only when something changed. ABC parameter
' nodes instead receive the Replace values directly through ChangeConnection.
Imports Microsoft.VisualBasic
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.IO
Imports System.Xml

Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.CubePlayer.Utilities
Imports GarroTix.CubePlayer.Utilities.Interop
Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.ComplexPassport.ComplexPassportClasses
Imports GarroTix.BIAnalysis.ABC
Imports GarroTix.CubePlayer.Repository.Cube
Imports Garrotix.Orion.Core

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class DialogPopupChangeConnection
    Inherits C1.Win.C1Ribbon.C1RibbonForm

    ''' <summary>
    ''' Handles member definition files: loads the file, takes the first Member element that has
    ''' children, and leaves matching and rewriting to ReplaceMe, whose result it returns. Any
    ''' exception, including malformed XML thrown by LoadXml, is swallowed by the empty Catch, so
    ''' the function then returns the default False.
    ''' </summary>
    Private Function ChangeLocalMember(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            ' The error info filled in by ReadFile is not inspected; a string of Nothing also
            ' compares equal to "" in VB, so both an empty and a missing read stop here with
            ' False.
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            ' GetElementsByTagName searches the whole document in order, so only the first Member
            ' element found is examined even if the file holds several.
            myNodeList = myXMLDoc.GetElementsByTagName("Member")
            If myNodeList.Count <= 0 Then
                ' Exit Function without a value returns the Boolean default, False.
                Exit Function
            End If

            Dim mynode As XmlNode = myNodeList.Item(0)
            If mynode.Name <> "Member" Then
                Return False
            End If
            ' A Member element without children has nothing for ReplaceMe to read by position.
            If mynode.ChildNodes.Count <= 0 Then
                Return False
            End If

            Dim node1 As XmlNode = mynode.SelectSingleNode("Server")
            Dim node2 As XmlNode = mynode.SelectSingleNode("Database")
            Dim node3 As XmlNode = mynode.SelectSingleNode("Cube")

            ChangeIt = ReplaceMe(myXMLDoc, mynode, MyLocalRepositoryFile)

            Return ChangeIt


        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Same flow as ChangeLocalMember, applied to the first NamedSet element of a named-set
    ''' definition file.
    ''' </summary>
    Private Function ChangeLocalNamedSet(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            myNodeList = myXMLDoc.GetElementsByTagName("NamedSet")
            If myNodeList.Count <= 0 Then
                Exit Function
            End If

            Dim mynode As XmlNode = myNodeList.Item(0)
            If mynode.Name <> "NamedSet" Then
                Return False
            End If
            If mynode.ChildNodes.Count <= 0 Then
                Return False
            End If

            Dim node1 As XmlNode = mynode.SelectSingleNode("Server")
            Dim node2 As XmlNode = mynode.SelectSingleNode("Database")
            Dim node3 As XmlNode = mynode.SelectSingleNode("Cube")

            ChangeIt = ReplaceMe(myXMLDoc, mynode, MyLocalRepositoryFile)

            Return ChangeIt

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Same flow as ChangeLocalMember, applied to the first Set element of a local set file.
    ''' </summary>
    Private Function ChangeLocalSet(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            myNodeList = myXMLDoc.GetElementsByTagName("Set")
            If myNodeList.Count <= 0 Then
                Exit Function
            End If

            Dim mynode As XmlNode = myNodeList.Item(0)
            If mynode.Name <> "Set" Then
                Return False
            End If
            If mynode.ChildNodes.Count <= 0 Then
                Return False
            End If

            Dim node1 As XmlNode = mynode.SelectSingleNode("Server")
            Dim node2 As XmlNode = mynode.SelectSingleNode("Database")
            Dim node3 As XmlNode = mynode.SelectSingleNode("Cube")

            ChangeIt = ReplaceMe(myXMLDoc, mynode, MyLocalRepositoryFile)

            Return ChangeIt

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Shared matcher for member, named-set and set files. It reads the current values by position:
    ''' child 1 is treated as the server, child 2 as the database and child 3 as the cube, so those
    ''' files must keep that child order. The named Server, Database and Cube lookups only decide
    ''' whether a comparison is attempted. When all three filters pass, it overwrites each field
    ''' whose Replace value is not "*", saves the whole document through WriteMe and returns True.
    ''' </summary>
    Private Function ReplaceMe(ByRef myXMLDoc As CubePlayerXmlDocument, ByRef mynode As XmlNode, ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Dim node1 As XmlNode = mynode.SelectSingleNode("Server")
        Dim node2 As XmlNode = mynode.SelectSingleNode("Database")
        Dim node3 As XmlNode = mynode.SelectSingleNode("Cube")

        Dim ChangeIt As Boolean = False

        Dim myServer As String = Me.ReplaceServer
        Dim myDatabase As String = Me.ReplaceDatabase
        Dim myCube As String = Me.ReplaceCube

        Dim FilterServer As Boolean = False
        Dim FilterDatabase As Boolean = False
        Dim FilterCube As Boolean = False

        Try
            ' A "*" Find acts as a wildcard. The replacement step below tests Me.ReplaceServer
            ' rather than myServer, so in these files a wildcard Find still lets the server be
            ' replaced when a concrete Replace value is given.
            If Me.FindServer = "*" Then
                myServer = "*"
                FilterServer = True
            Else
                ' The comparison is case-insensitive through ToUpper on both sides, so FindServer
                ' "Srv1" matches a stored "SRV1". If the Server element is absent, the filter
                ' stays False and the file is left untouched.
                If Not node1 Is Nothing AndAlso Me.FindServer.ToUpper.Equals(mynode.ChildNodes.Item(1).InnerText.ToUpper) Then
                    FilterServer = True
                End If
            End If

            If Me.FindDatabase = "*" Then
                myDatabase = "*"
                FilterDatabase = True
            Else
                If Not node2 Is Nothing AndAlso Me.FindDatabase.ToUpper.Equals(mynode.ChildNodes.Item(2).InnerText.ToUpper) Then
                    FilterDatabase = True
                End If
            End If

            If Me.FindCube = "*" Then
                myCube = "*"
                FilterCube = True
            Else
                If Not node3 Is Nothing AndAlso Me.FindCube.ToUpper.Equals(mynode.ChildNodes.Item(3).InnerText.ToUpper) Then
                    FilterCube = True
                End If
            End If

            ' All three filters must pass. Example: Find = ("*", "Sales", "*") and Replace = ("*",
            ' "Sales2", "*") on a file whose database child reads "sales" passes every filter.
            ' Only child 2 is rewritten to "Sales2", and the function returns True after saving.
            If FilterServer AndAlso FilterDatabase AndAlso FilterCube Then
                If Me.ReplaceServer <> "*" Then
                    mynode.ChildNodes.Item(1).InnerText = Me.ReplaceServer
                    ChangeIt = True
                End If

                If Me.ReplaceDatabase <> "*" Then
                    mynode.ChildNodes.Item(2).InnerText = Me.ReplaceDatabase
                    ChangeIt = True
                End If

                If Me.ReplaceCube <> "*" Then
                    mynode.ChildNodes.Item(3).InnerText = Me.ReplaceCube
                    ChangeIt = True
                End If

            End If

            If ChangeIt Then
                WriteMe(myXMLDoc, MyLocalRepositoryFile)
                Return ChangeIt
            End If

        Catch
            ' Any failure, such as a node with fewer than four children making a positional lookup
            ' fail, or an exception inside WriteMe, is reported as False.
            ChangeIt = False
        End Try

        Return ChangeIt

    End Function

    ''' <summary>
    ''' Handles query designer files. The first QueryDesigner element must carry a non-empty first
    ''' attribute called name and must have children. Server, Database and Cube are read from the
    ''' first attribute of the matching child elements rather than by position. A cube change also
    ''' rewrites the cube name inside the stored query text. Returns True only after saving; every
    ''' other path, including caught exceptions, ends with the default False.
    ''' </summary>
    Private Function ChangeLocalDesigner(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            myNodeList = myXMLDoc.GetElementsByTagName("QueryDesigner")
            If myNodeList.Count <= 0 Then
                Exit Function
            End If

            Dim mynode As XmlNode = myNodeList.Item(0)
            If mynode.Name <> "QueryDesigner" Then
                Return False
            End If
            If mynode.Attributes.Count < 1 Then
                Return False
            End If
            ' Attribute order matters: if the name attribute is not the first attribute, the file
            ' is treated as unsuitable.
            If Not mynode.Attributes.Item(0).Name.Equals("name") Then
                Return False
            End If
            ' After the position check, the name attribute is looked up by name and must not be
            ' empty.
            If mynode.Attributes("name").Value = "" Then
                Return False
            End If
            If mynode.ChildNodes.Count <= 0 Then
                Return False
            End If

            Dim node1 As XmlNode = mynode.SelectSingleNode("Server")
            Dim node2 As XmlNode = mynode.SelectSingleNode("Database")
            Dim node3 As XmlNode = mynode.SelectSingleNode("Cube")

            Dim myServer As String = Me.ReplaceServer
            Dim myDatabase As String = Me.ReplaceDatabase
            Dim myCube As String = Me.ReplaceCube

            Dim FilterServer As Boolean = False
            Dim FilterDatabase As Boolean = False
            Dim FilterCube As Boolean = False

            If Me.FindServer = "*" Then
                myServer = "*"
                FilterServer = True
            Else
                ' Only the first attribute of the Server element is compared, whatever its name.
                ' An element without attributes throws here and ends in the empty Catch.
                If Not node1 Is Nothing AndAlso Me.FindServer.ToUpper.Equals(node1.Attributes.Item(0).Value.ToUpper) Then
                    FilterServer = True
                End If
            End If

            If Me.FindDatabase = "*" Then
                myDatabase = "*"
                FilterDatabase = True
            Else
                If Not node2 Is Nothing AndAlso Me.FindDatabase.ToUpper.Equals(node2.Attributes.Item(0).Value.ToUpper) Then
                    FilterDatabase = True
                End If
            End If

            If Me.FindCube = "*" Then
                myCube = "*"
                FilterCube = True
            Else
                If Not node3 Is Nothing AndAlso Me.FindCube.ToUpper.Equals(node3.Attributes.Item(0).Value.ToUpper) Then
                    FilterCube = True
                End If
            End If

            ' Each field is replaced only when its Find value literally matches the stored value a
            ' second time. A "*" Find therefore passes the filter above but leaves that field
            ' alone unless the stored value is itself "*". Example: Find = ("*", "DB1", "*"),
            ' Replace = ("S2", "DB2", "C2") and stored ("S1", "db1", "C1") changes only the
            ' database attribute, to "DB2".
            If FilterServer AndAlso FilterDatabase AndAlso FilterCube Then
                If Me.ReplaceServer <> "*" Then
                    If Me.FindServer <> "" AndAlso Not node1 Is Nothing AndAlso Me.FindServer.ToUpper.Equals(node1.Attributes.Item(0).Value.ToUpper) Then
                        node1.Attributes.Item(0).Value = Me.ReplaceServer
                        ChangeIt = True
                    End If
                End If

                If Me.ReplaceDatabase <> "*" Then
                    If Me.FindDatabase <> "" AndAlso Not node2 Is Nothing AndAlso Me.FindDatabase.ToUpper.Equals(node2.Attributes.Item(0).Value.ToUpper) Then
                        node2.Attributes.Item(0).Value = Me.ReplaceDatabase
                        ChangeIt = True
                    End If
                End If

                If Me.ReplaceCube <> "*" Then
                    ' A rename to the same cube name is skipped, so neither the attribute nor the
                    ' query text is rewritten when nothing would change.
                    If Me.FindCube <> "" AndAlso Not node3 Is Nothing AndAlso Me.FindCube.ToUpper.Equals(node3.Attributes.Item(0).Value.ToUpper) AndAlso Me.FindCube <> Me.ReplaceCube Then
                        node3.Attributes.Item(0).Value = Me.ReplaceCube
                        ChangeIt = True


                        Dim queryCommandNode As XmlNode = mynode.SelectSingleNode("QueryCommand")
                        ' The query is rewritten only when the first child of QueryCommand is
                        ' exactly an XmlCDataSection; other content is left as it is, although the
                        ' cube attribute above has already been changed. An empty result from
                        ' GetChangeCubeName keeps the original command.
                        If Not queryCommandNode Is Nothing AndAlso Not queryCommandNode.ChildNodes Is Nothing AndAlso queryCommandNode.ChildNodes.Count > 0 AndAlso queryCommandNode.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                            Dim c As XmlCDataSection = queryCommandNode.ChildNodes(0)
                            Dim mycommand As String = c.Value
                            If mycommand <> "" Then
                                mycommand = Me.GetChangeCubeName(mycommand, Me.ReplaceCube)
                                If mycommand <> "" Then
                                    c.Value = mycommand
                                End If
                            End If
                        End If

                    End If
                End If
            End If

            ' With no change, the Try falls through to the end of the function, which returns the
            ' default False.
            If ChangeIt Then
                WriteMe(myXMLDoc, MyLocalRepositoryFile)
                Return True
            End If

        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Handles cockpit summary files, which may hold several Connection elements. Each connection
    ''' is matched by position: child 2 is read as the server, child 4 as the database and child 5
    ''' as the cube. Unlike ReplaceMe and the designer path, a field here is replaced only when
    ''' neither its Find value nor its Replace value is "*". A positional lookup past the last child
    ''' throws, and the function then returns False even if earlier connections were already saved.
    ''' </summary>
    Private Function ChangeLocalControlPanel(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False
            ' ChangeIt records that some connection matched. Changed records that the document was
            ' saved at least once, and it becomes the result.
            Dim Changed As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            myNodeList = myXMLDoc.GetElementsByTagName("Connection")
            If myNodeList.Count <= 0 Then
                Exit Function
            End If

            Dim myconnection As XmlNode
            For myconnectionCounter As Integer = 0 To myNodeList.Count - 1
                myconnection = myNodeList.Item(myconnectionCounter)
                If myconnection.Name <> "Connection" Then
                    Return False
                End If
                ' A connection with no children ends the loop; the result still reports whether
                ' earlier connections were already written to disk.
                If myconnection.ChildNodes.Count < 1 Then
                    Return Changed
                End If

                Dim myServer As String = Me.ReplaceServer
                Dim myDatabase As String = Me.ReplaceDatabase
                Dim myCube As String = Me.ReplaceCube

                Dim FilterServer As Boolean = False
                Dim FilterDatabase As Boolean = False
                Dim FilterCube As Boolean = False

                If Me.FindServer = "*" Then
                    myServer = "*"
                    FilterServer = True
                Else
                    If Me.FindServer.ToUpper.Equals(myconnection.ChildNodes.Item(2).InnerText.ToUpper) Then
                        FilterServer = True
                    End If
                End If

                If Me.FindDatabase = "*" Then
                    myDatabase = "*"
                    FilterDatabase = True
                Else
                    If Me.FindDatabase.ToUpper.Equals(myconnection.ChildNodes.Item(4).InnerText.ToUpper) Then
                        FilterDatabase = True
                    End If
                End If

                If Me.FindCube = "*" Then
                    myCube = "*"
                    FilterCube = True
                Else
                    If Me.FindCube.ToUpper.Equals(myconnection.ChildNodes.Item(5).InnerText.ToUpper) Then
                        FilterCube = True
                    End If
                End If

                If FilterServer AndAlso FilterDatabase AndAlso FilterCube Then
                    ' myServer was forced to "*" when FindServer is "*", so a wildcard Find leaves
                    ' the server alone. Example: Find = ("*", "DB1", "C1") with Replace = ("S2",
                    ' "DB2", "C2") changes only the database and the cube of a matching
                    ' connection.
                    If myServer <> "*" Then
                        myconnection.ChildNodes.Item(2).InnerText = Me.ReplaceServer
                        ChangeIt = True
                    End If

                    If myDatabase <> "*" Then
                        myconnection.ChildNodes.Item(4).InnerText = Me.ReplaceDatabase
                        ChangeIt = True
                    End If

                    If myCube <> "*" Then
                        myconnection.ChildNodes.Item(5).InnerText = Me.ReplaceCube
                        ChangeIt = True
                    End If

                End If

                ' ChangeIt is not cleared between connections. Once one connection matches,
                ' WriteMe saves the whole document again after each later connection, and each
                ' save includes all edits made so far.
                If ChangeIt Then
                    WriteMe(myXMLDoc, MyLocalRepositoryFile)
                    Changed = True
                End If
            Next

            ' This point is reached only after every connection was examined; the result is True
            ' if any save happened.
            If Changed Then
                Return True
            End If

            Return False


        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Handles ABC analysis files. The first ABCParameter element is expected to hold Server,
    ''' Database and Cube elements whose first child is a CDATA section carrying the value. Matching
    ''' and replacement follow the same rules as the designer path, without the same-name test for
    ''' the cube or any query rewrite.
    ''' </summary>
    Private Function ChangeLocalABCAnalysis(ByRef MyLocalRepositoryFile As LocalRepositoryFile) As Boolean

        Try

            If System.IO.File.Exists(MyLocalRepositoryFile.DisplayFile) = False Then
                Return False
            End If

            Dim ChangeIt As Boolean = False

            Dim myInt As VirtualErrorInfoBase = Nothing
            Dim MyString As String = XMLHelper.ReadFile(MyLocalRepositoryFile.DisplayFile, myInt)
            If MyString = "" Then
                Return False
            End If

            Dim myXMLDoc As New CubePlayerXmlDocument
            myXMLDoc.LoadXml(MyString)

            Dim myNodeList As XmlNodeList
            myNodeList = myXMLDoc.GetElementsByTagName("ABCParameter")
            If myNodeList.Count <= 0 Then
                Exit Function
            End If

            Dim mynode As XmlNode = myNodeList.Item(0)
            If mynode.Name <> "ABCParameter" Then
                Return False
            End If

            ' A missing Server, Database or Cube element, or a first child that is not CDATA,
            ' throws here, and the function returns False through the empty Catch.
            Dim node1 As XmlCDataSection = CType(mynode.SelectSingleNode("Server").ChildNodes(0), XmlCDataSection)
            Dim node2 As XmlCDataSection = CType(mynode.SelectSingleNode("Database").ChildNodes(0), XmlCDataSection)
            Dim node3 As XmlCDataSection = CType(mynode.SelectSingleNode("Cube").ChildNodes(0), XmlCDataSection)

            Dim myServer As String = Me.ReplaceServer
            Dim myDatabase As String = Me.ReplaceDatabase
            Dim myCube As String = Me.ReplaceCube

            Dim FilterServer As Boolean = False
            Dim FilterDatabase As Boolean = False
            Dim FilterCube As Boolean = False

            If Me.FindServer = "*" Then
                myServer = "*"
                FilterServer = True
            Else
                If Not node1 Is Nothing AndAlso Me.FindServer.ToUpper.Equals(node1.Value.ToUpper) Then
                    FilterServer = True
                End If
            End If

            If Me.FindDatabase = "*" Then
                myDatabase = "*"
                FilterDatabase = True
            Else
                If Not node2 Is Nothing AndAlso Me.FindDatabase.ToUpper.Equals(node2.Value.ToUpper) Then
                    FilterDatabase = True
                End If
            End If

            If Me.FindCube = "*" Then
                myCube = "*"
                FilterCube = True
            Else
                If Not node3 Is Nothing AndAlso Me.FindCube.ToUpper.Equals(node3.Value.ToUpper) Then
                    FilterCube = True
                End If
            End If

            ' As in the designer path, a "*" Find lets the filter pass but blocks replacing that
            ' field, because the second check compares the literal "*" with the stored value.
            If FilterServer AndAlso FilterDatabase AndAlso FilterCube Then
                If Me.ReplaceServer <> "*" Then
                    If Me.FindServer <> "" AndAlso Not node1 Is Nothing AndAlso Me.FindServer.ToUpper.Equals(node1.Value.ToUpper) Then
                        node1.Value = Me.ReplaceServer
                        ChangeIt = True
                    End If
                End If

                If Me.ReplaceDatabase <> "*" Then
                    If Me.FindDatabase <> "" AndAlso Not node2 Is Nothing AndAlso Me.FindDatabase.ToUpper.Equals(node2.Value.ToUpper) Then
                        node2.Value = Me.ReplaceDatabase
                        ChangeIt = True
                    End If
                End If

                If Me.ReplaceCube <> "*" Then
                    If Me.FindCube <> "" AndAlso Not node3 Is Nothing AndAlso Me.FindCube.ToUpper.Equals(node3.Value.ToUpper) Then
                        node3.Value = Me.ReplaceCube
                        ChangeIt = True
                    End If
                End If

            End If

            If ChangeIt Then
                WriteMe(myXMLDoc, MyLocalRepositoryFile)
                Return True
            End If

        Catch ex As Exception

        End Try

    End Function


    ''' <summary>
    ''' Walks the local tree recursively, starting from the roots of TreeViewLocal when no
    ''' collection is given. It applies the per-type change to every checked node whose Tag is
    ''' exactly a LocalRepositoryFile. The results of the per-type calls are ignored. Repository
    ''' definition files have no case here, unlike in ChangeSelectedlFiles, so they pass through
    ''' unchanged.
    ''' </summary>
    Private Sub ChangeLocalFiles(Optional ByVal MyNodes As TreeNodeCollection = Nothing)

        Dim tn As TreeNode = Nothing

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewLocal.Nodes
        End If

        Dim myLocalRepositoryFile As LocalRepositoryFile

        For Each tn In MyNodes
            ' GetType Is compares exact types, so a Tag whose class derives from
            ' LocalRepositoryFile is skipped.
            If Not tn.Tag Is Nothing AndAlso tn.Tag.GetType Is GetType(LocalRepositoryFile) AndAlso tn.Checked Then



                myLocalRepositoryFile = tn.Tag
                Select Case myLocalRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.Dashboards
                        Me.ChangeLocalDashBoard(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.DynamicDocuments
                        Me.ChangeLocalDynamicDocument(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.StaticReports
                        Me.ChangeLocalStaticReport(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.Designer
                        Me.ChangeLocalDesigner(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.ABCAnalysis
                        Me.ChangeLocalABCAnalysis(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.CockpitSummaries
                        Me.ChangeLocalControlPanel(myLocalRepositoryFile)
                        Exit Select
                End Select


            End If

            ' Children are visited whether or not their parent is checked or tagged.
            If tn.Nodes.Count > 0 Then
                Me.ChangeLocalFiles(tn.Nodes)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Same walk over TreeViewSelected. It additionally routes repository definition files by
    ''' extension to the measure, member, named-set and local set handlers.
    ''' </summary>
    Private Sub ChangeSelectedlFiles(Optional ByVal MyNodes As TreeNodeCollection = Nothing)

        Dim tn As TreeNode = Nothing

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewSelected.Nodes
        End If

        Dim myLocalRepositoryFile As LocalRepositoryFile

        For Each tn In MyNodes
            If Not tn.Tag Is Nothing AndAlso tn.Tag.GetType Is GetType(LocalRepositoryFile) AndAlso tn.Checked Then



                myLocalRepositoryFile = tn.Tag
                Select Case myLocalRepositoryFile.FileType
                    Case LocalRepositoryFileEnum.Dashboards
                        Me.ChangeLocalDashBoard(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.DynamicDocuments
                        Me.ChangeLocalDynamicDocument(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.StaticReports
                        Me.ChangeLocalStaticReport(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.Designer
                        Me.ChangeLocalDesigner(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.ABCAnalysis
                        Me.ChangeLocalABCAnalysis(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.CockpitSummaries
                        Me.ChangeLocalControlPanel(myLocalRepositoryFile)
                        Exit Select

                    Case LocalRepositoryFileEnum.Repositories
                        ' The Extension value must equal one of these literals, leading dot
                        ' included, to be handled; any other extension is skipped, and at most one
                        ' branch matches.
                        If myLocalRepositoryFile.Extension = ".measure-cfg" Then
                            Me.ChangeLocalMeasure(myLocalRepositoryFile)
                        End If

                        If myLocalRepositoryFile.Extension = ".member-cfg" Then
                            Me.ChangeLocalMember(myLocalRepositoryFile)
                        End If

                        If myLocalRepositoryFile.Extension = ".namedset-cfg" Then
                            Me.ChangeLocalNamedSet(myLocalRepositoryFile)
                        End If

                        If myLocalRepositoryFile.Extension = ".localset-cfg" Then
                            Me.ChangeLocalSet(myLocalRepositoryFile)
                        End If

                End Select


            End If

            If tn.Nodes.Count > 0 Then
                Me.ChangeSelectedlFiles(tn.Nodes)
            End If

        Next

    End Sub


    ''' <summary>
    ''' Walks TreeViewABC recursively and hands each checked ABCAnalysisParameter node the three
    ''' Replace values through ChangeConnection. The Find values play no part here, so every checked
    ''' parameter is retargeted, and a "*" Replace value is passed on as it stands.
    ''' </summary>
    Private Sub ChangeABCAnalysisFiles(Optional ByVal MyNodes As TreeNodeCollection = Nothing)

        Dim tn As TreeNode = Nothing

        If MyNodes Is Nothing Then
            MyNodes = Me.TreeViewABC.Nodes
        End If

        Dim myABCAnalysisParameter As ABCAnalysisParameter

        For Each tn In MyNodes
            If Not tn.Tag Is Nothing AndAlso tn.Tag.GetType Is GetType(ABCAnalysisParameter) AndAlso tn.Checked Then
                myABCAnalysisParameter = tn.Tag
                myABCAnalysisParameter.ChangeConnection(Me.ReplaceServer, Me.ReplaceDatabase, Me.ReplaceCube)
            End If

            ' Recursion covers nested groups; checked children of unchecked parents are still
            ' processed.
            If tn.Nodes.Count > 0 Then
                Me.ChangeABCAnalysisFiles(tn.Nodes)
            End If

        Next

    End Sub


End Class
End Namespace
