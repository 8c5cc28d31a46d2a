' Builds, loads and repairs the per-user start page configuration, an XML file with a Root element
' whose first child, Users, holds User elements, each with Header, Body, Connections, Workspaces
' and five ReportGroups. ReadStartPageConfiguration is the entry point: it sets mvarFileName under
' the solution root folder, then reads that file, copies a template from the executable's folder,
' or writes a default file through CreateStartPageConfigurationFile. Every path ends in
' ReadStartPageXML, which loads the file named by mvarFileName into mvarDocument and fills
' mvarRootNode, mvarUsersNode and mvarUserNode. mvarFileName must be set before ReadStartPageXML
' or either creation method runs, and mvarUserName and mvarAccountName must be set before User
' elements are matched or written.
Imports System.Xml

Imports GarroTix.Connectors.MSOlap80.ErrorInfo
Imports GarroTix.Connectors.MSOlap80.QueryStructures
Imports GarroTix.Connectors.MSOlap80.QueryDesigner

Imports Garrotix.Orion.Core
Imports GarroTix.Common.Files

Namespace GarroTix.CubePlayer.Viewer
Partial Public Class StartPage

    ''' <summary>
    ''' Writes a default configuration with one User entry for the current name and account to the
    ''' path in mvarFileName, overwriting any file there, then loads it back. Any exception while
    ''' building, saving or reading ends the method without notice, and the member fields keep
    ''' whatever values they held before.
    ''' </summary>
    Private Sub CreateStartPageConfigurationFile()
        Try


            Dim objDocument As New CubePlayerXmlDocument
            Dim objDeclarationNode As XmlDeclaration
            ' The declaration node is created here but only placed once the root exists, because
            ' InsertBefore needs a node that is already in the document to anchor on.
            objDeclarationNode = objDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            Dim objRootNode As XmlElement
            objRootNode = objDocument.CreateElement("Root")
            objDocument.AppendChild(objRootNode)
            ' InsertBefore puts the declaration ahead of Root, so it becomes the document's first
            ' node even though Root was appended first.
            objDocument.InsertBefore(objDeclarationNode, objRootNode)

            Dim objUsersNode As XmlElement
            objUsersNode = objDocument.CreateElement("Users")
            objRootNode.AppendChild(objUsersNode)

            Dim objUserNode As XmlElement
            objUserNode = objDocument.CreateElement("User")


            ' The order of these two SetAttribute calls matters: ReadStartPageXML identifies a
            ' User by position, with attribute 0 named "name" and attribute 1 named "account".
            objUserNode.SetAttribute("name", Me.mvarUserName)
            objUserNode.SetAttribute("account", Me.mvarAccountName)
            objUsersNode.AppendChild(objUserNode)

            Dim objElementNode As XmlElement
            Dim objSubElementNode As XmlElement
            Dim objCDataNode As XmlCDataSection

            ' Header and Body each get an empty CDATA section as their only child, so the element
            ' exists with a CDATA child rather than with no children at all.
            objElementNode = objDocument.CreateElement("Header")
            objUserNode.AppendChild(objElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objElementNode.AppendChild(objCDataNode)


            objElementNode = objDocument.CreateElement("Body")
            objUserNode.AppendChild(objElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objElementNode.AppendChild(objCDataNode)

            ' Connections and Workspaces share one shape: a DisplayName whose CDATA holds the
            ' section title, then a Property with empty CDATA.
            objElementNode = objDocument.CreateElement("Connections")
            objUserNode.AppendChild(objElementNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Connections")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)


            objElementNode = objDocument.CreateElement("Workspaces")
            objUserNode.AppendChild(objElementNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Workspaces")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)


            ' Five ReportGroup entries follow, each with DisplayName "Reports", an empty Property
            ' and an empty Reports element.
            objElementNode = objDocument.CreateElement("ReportGroups")
            objUserNode.AppendChild(objElementNode)

            Dim objReportsNode As XmlElement
            Dim objReportGroupNode As XmlElement

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)


            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)


            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            ' Passing False as the append argument truncates an existing file. The encoding comes
            ' from the same EncodingUtility call that ReadFile uses, so the bytes written here
            ' decode correctly when read back.
            Dim objStreamWriter As New System.IO.StreamWriter(mvarFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                objDocument.Save(objStreamWriter)
            Finally
                ' If the StreamWriter constructor itself throws, this Finally is never entered;
                ' the outer Catch handles that case.
                If Not objStreamWriter Is Nothing Then
                    objStreamWriter.Close()
                End If
            End Try

            ' ReadFile reports failure through objErrorInfo and an empty string, but neither is
            ' checked here, unlike the checks in ReadStartPageConfiguration.
            Dim objErrorInfo As VirtualErrorInfoBase = Nothing
            Dim strBuffer As String = ReadFile(mvarFileName, objErrorInfo)

            ' ReadStartPageXML loads from mvarFileName, the same path just written, so
            ' mvarDocument ends up holding this newly saved tree.
            ReadStartPageXML(strBuffer)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Builds the same default tree as CreateStartPageConfigurationFile, but the target path comes
    ''' from Name, and that path is also stored in mvarFileName. Exceptions are discarded here in
    ''' the same way.
    ''' </summary>
    Private Sub CreateStartPageConfigurationFile_Moj(ByVal Name As String)
        Try


            Dim objDocument As New CubePlayerXmlDocument
            Dim objDeclarationNode As XmlDeclaration
            objDeclarationNode = objDocument.CreateXmlDeclaration("1.0", "UTF-16", "")

            Dim objRootNode As XmlElement
            objRootNode = objDocument.CreateElement("Root")
            objDocument.AppendChild(objRootNode)
            objDocument.InsertBefore(objDeclarationNode, objRootNode)

            Dim objUsersNode As XmlElement
            objUsersNode = objDocument.CreateElement("Users")
            objRootNode.AppendChild(objUsersNode)

            Dim objUserNode As XmlElement
            objUserNode = objDocument.CreateElement("User")


            objUserNode.SetAttribute("name", Me.mvarUserName)
            objUserNode.SetAttribute("account", Me.mvarAccountName)
            objUsersNode.AppendChild(objUserNode)

            Dim objElementNode As XmlElement
            Dim objSubElementNode As XmlElement
            Dim objCDataNode As XmlCDataSection

            objElementNode = objDocument.CreateElement("Header")
            objUserNode.AppendChild(objElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objElementNode.AppendChild(objCDataNode)


            objElementNode = objDocument.CreateElement("Body")
            objUserNode.AppendChild(objElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objElementNode.AppendChild(objCDataNode)

            objElementNode = objDocument.CreateElement("Connections")
            objUserNode.AppendChild(objElementNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Connections")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)


            objElementNode = objDocument.CreateElement("Workspaces")
            objUserNode.AppendChild(objElementNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Workspaces")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objElementNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objElementNode = objDocument.CreateElement("ReportGroups")
            objUserNode.AppendChild(objElementNode)

            Dim objReportsNode As XmlElement
            Dim objReportGroupNode As XmlElement

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)


            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            objReportGroupNode = objDocument.CreateElement("ReportGroup")
            objElementNode.AppendChild(objReportGroupNode)

            objSubElementNode = objDocument.CreateElement("DisplayName")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("Reports")
            objSubElementNode.AppendChild(objCDataNode)

            objSubElementNode = objDocument.CreateElement("Property")
            objReportGroupNode.AppendChild(objSubElementNode)
            objCDataNode = objDocument.CreateCDataSection("")
            objSubElementNode.AppendChild(objCDataNode)

            objReportsNode = objDocument.CreateElement("Reports")
            objReportGroupNode.AppendChild(objReportsNode)

            ' Storing Name before saving is required, because ReadStartPageXML loads whatever file
            ' mvarFileName names, not the string it is given.
            mvarFileName = Name
            ' The file is overwritten, not appended to, and it uses the shared CubePlayer encoding
            ' so ReadFile can decode it.
            Dim objStreamWriter As New System.IO.StreamWriter(Name, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            Try
                objDocument.Save(objStreamWriter)
            Finally
                If Not objStreamWriter Is Nothing Then
                    objStreamWriter.Close()
                End If
            End Try

            Dim objErrorInfo As VirtualErrorInfoBase = Nothing
            Dim strBuffer As String = ReadFile(Name, objErrorInfo)

            ' After this call, mvarDocument, mvarRootNode, mvarUsersNode and mvarUserNode refer to
            ' the file at Name.
            ReadStartPageXML(strBuffer)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Picks the configuration source in a fixed order: an existing file in the solution root, then
    ''' a template next to the running assembly, copied into the solution root, and finally a
    ''' default file that is generated. Any exception ends the method silently.
    ''' </summary>
    Private Sub ReadStartPageConfiguration()
        Try
            Dim strStartPage As String
            ' Example: a RootFolder of C:\Sol gives C:\Sol\ followed by the configuration file
            ' name. A separator is added even when RootFolder already ends with one.
            strStartPage = FormMain.MainForm.SolutionClient.RootFolder
            strStartPage &= "\"
            strStartPage &= REGISTERED_SUPERNODES_CONFIGURATION_FILENAME


            ' The path is stored before any branch runs, because the copy target,
            ' CreateStartPageConfigurationFile and ReadStartPageXML all depend on mvarFileName.
            mvarFileName = strStartPage

            'Check if the file exists
            If System.IO.File.Exists(Me.mvarFileName) Then

                Dim objErrorInfo As VirtualErrorInfoBase = Nothing
                Dim strBuffer As String = ReadFile(Me.mvarFileName, objErrorInfo)
                ' XML is parsed only when the read succeeded and returned text. An empty or
                ' unreadable file leaves mvarDocument and the node fields untouched.
                If objErrorInfo Is Nothing And strBuffer <> "" Then
                    ReadStartPageXML(strBuffer)
                End If

            Else

                'Check if the template file exists
                Dim nLastPos As Integer
                Dim strProgramPath As String

                ' CodeBase is a URI string, not a file path, so its scheme prefix is removed below
                ' before the folder is taken.
                strProgramPath = System.Reflection.Assembly.GetExecutingAssembly().CodeBase

                'Check if it is a network share foldername(eg: \\servername\foldername)
                nLastPos = strProgramPath.LastIndexOf("///")

                If nLastPos > 0 Then
                    strProgramPath = strProgramPath.Substring(nLastPos + 3)
                Else
                    'Check if it is a local drive path(eg: drive letter\foldername)
                    nLastPos = strProgramPath.LastIndexOf("//")
                    If nLastPos > 0 Then
                        strProgramPath = strProgramPath.Substring(nLastPos + 2)
                    End If
                End If

                ' The configuration file name is appended to whatever folder FolderName returns,
                ' so the template must carry the same file name as the per-solution file.
                strProgramPath = Filenames.FolderName(strProgramPath)
                strProgramPath &= "\" & REGISTERED_SUPERNODES_CONFIGURATION_FILENAME

                If System.IO.File.Exists(strProgramPath) Then
                    ' File.Copy without overwrite throws if the target exists, but this branch is
                    ' reached only after File.Exists reported no file at mvarFileName.
                    System.IO.File.Copy(strProgramPath, Me.mvarFileName)

                    Dim objErrorInfo As VirtualErrorInfoBase = Nothing
                    Dim strBuffer As String = ReadFile(Me.mvarFileName, objErrorInfo)
                    If objErrorInfo Is Nothing And strBuffer <> "" Then
                        ReadStartPageXML(strBuffer)
                    End If

                Else
                    ' With neither a solution file nor a template, a default file is written to
                    ' mvarFileName and loaded.
                    CreateStartPageConfigurationFile()
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Returns the whole file as text decoded with the CubePlayer encoding. On failure it returns
    ''' String.Empty and sets ErrorInfo to a FileError ApplicationError, so callers must check both
    ''' values.
    ''' </summary>
    Private Function ReadFile(ByVal Filename As String, ByRef ErrorInfo As GarroTix.Connectors.MSOlap80.ErrorInfo.VirtualErrorInfoBase) As String
        Dim strReturnValue As String = String.Empty
        ' ErrorInfo is a ByRef argument and is cleared first, so a value left from an earlier call
        ' cannot be mistaken for a failure of this one.
        ErrorInfo = Nothing

        Dim objStreamReader As System.IO.StreamReader = Nothing

        Dim nFileStream As System.IO.FileStream = Nothing

        Try
            Dim objFileInfo As New System.IO.FileInfo(Filename)
            ' FileInfo.OpenRead throws for a missing or locked file. That exception becomes the
            ' ErrorInfo set in the Catch below, not an exception passed to the caller.
            nFileStream = objFileInfo.OpenRead
            ' If the stream cannot be read, the method returns an empty string with ErrorInfo
            ' still Nothing.
            If nFileStream.CanRead Then
                objStreamReader = New System.IO.StreamReader(nFileStream, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)

                strReturnValue = objStreamReader.ReadToEnd
            End If
        Catch ex As Exception
            ' The wrapped exception and the source name are kept in ErrorInfo, so the cause can be
            ' examined without rethrowing.
            ErrorInfo = New ApplicationError(ErrorTypeEnum.FileError, _
                                              ErrorSeverityEnum.Exception, _
                                              ex, _
                                              "GarroTix.CubePlayer.Viewer.StartPage")
        Finally
            ' Both handles are closed in Finally, so the file is released whether reading
            ' succeeded or threw.
            If Not objStreamReader Is Nothing Then
                objStreamReader.Close()
            End If

            If Not nFileStream Is Nothing Then
                nFileStream.Close()
            End If
        End Try
        ' Reached on both success and failure; only ErrorInfo tells an empty file apart from a
        ' failed read.
        Return strReturnValue
    End Function


    ''' <summary>
    ''' Parses the file named by mvarFileName into a new mvarDocument, records its Root and Users
    ''' nodes, and selects a User node. When none is selected, it appends a default User subtree to
    ''' the in-memory document only, because nothing here saves the document.
    ''' </summary>
    Private Sub ReadStartPageXML(ByVal XMLData As String)
        Dim blnUserNameFound As Boolean = False
        Try
            mvarDocument = New CubePlayerXmlDocument
            ' With no resolver, Load does not fetch external DTDs or entities referenced by the
            ' file.
            mvarDocument.XmlResolver = Nothing

            ' The loaded content comes from disk at mvarFileName, so the file and that field must
            ' agree before this runs.
            mvarDocument.Load(Me.mvarFileName)



            Dim objRootList As XmlNodeList
            Dim objNode As XmlNode, objSubNode As XmlNode


            ' GetElementsByTagName searches the whole tree, so the first element named Root at any
            ' depth is used. If there is none, or it has no children, the method exits before
            ' setting the node fields.
            objRootList = mvarDocument.GetElementsByTagName("Root")
            If objRootList.Count <= 0 Then Exit Sub

            objNode = objRootList.Item(0)
            If objNode.Name <> "Root" Then Exit Sub
            If objNode.ChildNodes Is Nothing Then Exit Sub
            If objNode.ChildNodes.Count <= 0 Then Exit Sub

            Me.mvarRootNode = objNode

            'Users
            objSubNode = objNode.ChildNodes(0)
            ' Users is taken as Root's first child by position, not by name, so a different node
            ' placed first would be treated as the Users node.
            If objSubNode.ChildNodes Is Nothing Then
                Exit Sub
            End If
            If objSubNode.ChildNodes.Count <= 0 Then
                Exit Sub
            End If
            ' mvarUsersNode is set only when that first child has children, which the default
            ' files always give it through their single User element.
            mvarUsersNode = objSubNode

            For Each objNode In objSubNode.ChildNodes
                If objNode.Name = "User" Then
                    If objNode.Attributes.Count > 0 Then
                        ' Attributes are matched by position. <User name="a" account="b"> passes,
                        ' while <User account="b" name="a"> fails this test and is skipped, as is
                        ' any element that is not named User.
                        If (objNode.Attributes(0).Name = "name" AndAlso objNode.Attributes(1).Name = "account") Then

                            ' The comparison ignores case because both sides are upper-cased. For
                            ' example, name "jsmith" matches mvarUserName "JSmith" as long as the
                            ' account values also match.
                            If objNode.Attributes(0).Value.ToUpper.Equals(Me.mvarUserName.ToUpper) AndAlso objNode.Attributes(1).Value.ToUpper.Equals(Me.mvarAccountName.ToUpper) Then
                                mvarUserNode = objNode
                                Exit For
                            Else
                                mvarUserNode = objNode
                                blnUserNameFound = True
                            End If

                        End If
                    End If
                End If
            Next

            ' This block creates a User element with the same attribute order and children as the
            ' default files, so later lookups by position keep working.
            If mvarUserNode Is Nothing Then
                Dim objUserNode As XmlElement
                objUserNode = mvarDocument.CreateElement("User")
                objUserNode.SetAttribute("name", Me.mvarUserName)
                objUserNode.SetAttribute("account", Me.mvarAccountName)
                ' The new User goes at the end of the Users node, after any User elements already
                ' in the file.
                objSubNode.AppendChild(objUserNode)

                Dim objElementNode As XmlElement
                Dim objSubElementNode As XmlElement
                Dim objCDataNode As XmlCDataSection

                objElementNode = mvarDocument.CreateElement("Header")
                objUserNode.AppendChild(objElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objElementNode.AppendChild(objCDataNode)

                objElementNode = mvarDocument.CreateElement("Body")
                objUserNode.AppendChild(objElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objElementNode.AppendChild(objCDataNode)


                objElementNode = mvarDocument.CreateElement("Connections")
                objUserNode.AppendChild(objElementNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objElementNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Connections")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objElementNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objElementNode = mvarDocument.CreateElement("Workspaces")
                objUserNode.AppendChild(objElementNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objElementNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Workspaces")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objElementNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)


                ' Five ReportGroup entries follow, each with DisplayName "Reports", an empty
                ' Property and an empty Reports element, matching the default file.
                objElementNode = mvarDocument.CreateElement("ReportGroups")
                objUserNode.AppendChild(objElementNode)

                ' Each of the five groups below is built the same way, so any change to one
                ' group's shape must be repeated in the other four and in both creation methods.
                Dim objReportGroupNode As XmlElement
                Dim objReportsNode As XmlElement

                'create report group
                objReportGroupNode = mvarDocument.CreateElement("ReportGroup")
                objElementNode.AppendChild(objReportGroupNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Reports")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objReportsNode = mvarDocument.CreateElement("Reports")
                objReportGroupNode.AppendChild(objReportsNode)


                'Create report group
                objReportGroupNode = mvarDocument.CreateElement("ReportGroup")
                objElementNode.AppendChild(objReportGroupNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Reports")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objReportsNode = mvarDocument.CreateElement("Reports")
                objReportGroupNode.AppendChild(objReportsNode)


                'Create report group
                objReportGroupNode = mvarDocument.CreateElement("ReportGroup")
                objElementNode.AppendChild(objReportGroupNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Reports")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objReportsNode = mvarDocument.CreateElement("Reports")
                objReportGroupNode.AppendChild(objReportsNode)


                'Create report group
                objReportGroupNode = mvarDocument.CreateElement("ReportGroup")
                objElementNode.AppendChild(objReportGroupNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Reports")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objReportsNode = mvarDocument.CreateElement("Reports")
                objReportGroupNode.AppendChild(objReportsNode)


                'Create report group
                objReportGroupNode = mvarDocument.CreateElement("ReportGroup")
                objElementNode.AppendChild(objReportGroupNode)

                objSubElementNode = mvarDocument.CreateElement("DisplayName")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("Reports")
                objSubElementNode.AppendChild(objCDataNode)

                objSubElementNode = mvarDocument.CreateElement("Property")
                objReportGroupNode.AppendChild(objSubElementNode)
                objCDataNode = mvarDocument.CreateCDataSection("")
                objSubElementNode.AppendChild(objCDataNode)

                objReportsNode = mvarDocument.CreateElement("Reports")
                objReportGroupNode.AppendChild(objReportsNode)


                ' Setting mvarUserNode last means that an exception part way through this block
                ' leaves it Nothing, even though a partial User element may already be attached to
                ' the document.
                mvarUserNode = objUserNode
            End If

        Catch ex As Exception

        End Try
    End Sub


End Class
End Namespace
