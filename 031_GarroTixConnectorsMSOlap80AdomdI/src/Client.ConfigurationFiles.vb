' Locates, seeds and loads the per-user XML configuration files for dashboards, static reports,
' dynamic documents and table styles kept under RootFolder. Each Read...Configuration method first
' builds the file path and stores it in a field. It then reads the existing file, or copies a
' template from the folder of the executing assembly, or builds a default document. A Read...XML
' step then finds or adds the User element for the current user name and account, and keeps the
' document and user node in fields. RegisterTableStyle and UnRegisterTableStyle later edit and
' save the table style document held in those fields. Each method with a Try block discards its
' exceptions silently, so after a failure the fields may stay Nothing.
Option Explicit On
Option Infer Off

Imports System.Xml
Imports Microsoft.AnalysisServices.AdomdClient
Imports GarroTix.Common.Licensing
Imports GarroTix.Interop.AdomdParser

Imports GarroTix.Connectors.MSOlap80.Utility
Imports GarroTix.Runtime.Common.Definitions
Imports GarroTix.Runtime.Common.Constants
Imports GarroTix.Connectors.MSOlap80.ErrorInfo

Imports GarroTix.Common.Service

Partial Public Class Client


#Region " Get Registration Information "

    ' Read the DashBoard configuration of the user
    Private Sub ReadDashBoardConfiguration()
        ' The path goes into mvarRegisteredDashBoardsFileName before any branch runs. The copy,
        ' the read and the Save in ReadDashBoardXML all need that field to point at the per-user
        ' file.
        Try
            Dim mvarFilename As String = RootFolder
            mvarFilename &= "\"
            mvarFilename &= REGISTERED_DASHBOARDS_CONFIGURATION_FILENAME
            mvarRegisteredDashBoardsFileName = mvarFilename

            ' An existing per-user file always wins over the template shipped next to the
            ' assembly.
            If System.IO.File.Exists(mvarRegisteredDashBoardsFileName) Then
                Dim MyError As VirtualErrorInfoBase = Nothing
                Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredDashBoardsFileName, MyError)
                ' If the file cannot be read or is empty, the document and user node fields stay
                ' as they were and the file is not rebuilt.
                If MyError Is Nothing AndAlso Not myXmlData = "" Then
                    ReadDashBoardXML(myXmlData)
                End If
            Else
                mvarFilename = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
                Dim myIndex As Integer = mvarFilename.LastIndexOf("///")
                If myIndex > 0 Then
                    mvarFilename = mvarFilename.Substring(myIndex + 3)
                Else
                    myIndex = mvarFilename.LastIndexOf("//")
                    If myIndex > 0 Then
                        mvarFilename = mvarFilename.Substring(myIndex + 2)
                    End If
                End If
                ' The template name is appended to the folder taken from the assembly path, so
                ' templates are looked up beside the running assembly.
                mvarFilename = GarroTix.Common.Files.Filenames.FolderName(mvarFilename)
                mvarFilename &= "\RegisteredDashBoards.spm-cfg"

                If System.IO.File.Exists(mvarFilename) Then
                    ' The template is copied to the per-user path, so later saves change the copy
                    ' and not the shipped template. No overwrite is requested, because this branch
                    ' runs only when the destination was not found.
                    System.IO.File.Copy(mvarFilename, mvarRegisteredDashBoardsFileName)

                    Dim MyError As VirtualErrorInfoBase = Nothing
                    Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredDashBoardsFileName, MyError)
                    If MyError Is Nothing AndAlso Not myXmlData = "" Then
                        ReadDashBoardXML(myXmlData)
                    End If
                Else
                    ' Reached only when neither the per-user file nor the template beside the
                    ' assembly exists.
                    CreateDashBoardConfigurationFile()
                End If

            End If

        Catch ex As Exception

        End Try

    End Sub

    ' Read the DashBoard configuration of the user out of the XML string
    Private Sub ReadDashBoardXML(ByVal XMLData As String)
        Try
            ' Each call replaces the document field with a new document. Setting XmlResolver to
            ' Nothing stops external entities and DTDs from being resolved while the string loads.
            mvarRegisteredDashBoardsDocument = New Orion.Core.CubePlayerXmlDocument
            mvarRegisteredDashBoardsDocument.XmlResolver = Nothing
            mvarRegisteredDashBoardsDocument.LoadXml(XMLData)
            ' The first Root element anywhere in the tree is used.
            Dim myNodeList As XmlNodeList = mvarRegisteredDashBoardsDocument.GetElementsByTagName("Root")

            If myNodeList.Count <= 0 Then
                Return
            End If

            Dim myNode As XmlNode
            myNode = myNodeList.Item(0)
            If Not myNode.Name = "Root" Then
                Return
            End If

            If myNode.ChildNodes Is Nothing Then Return

            If myNode.ChildNodes.Count <= 0 Then Return

            ' The Users container is taken as the first child node of Root, whatever its name.
            Dim myUsersNode As XmlNode = myNode.ChildNodes(0)
            If myUsersNode.ChildNodes Is Nothing Then Return
            If myUsersNode.ChildNodes.Count <= 0 Then Return

            Dim myLoopnode As XmlNode
            ' A User entry matches only if its first attribute is "name" and its second is
            ' "account". Both sides are upper-cased before comparing, so a stored name "jdoe"
            ' matches a user name "JDoe".
            For Each myLoopnode In myUsersNode.ChildNodes
                If myLoopnode.Name = "User" Then
                    If myLoopnode.Attributes.Count > 0 Then
                        If myLoopnode.Attributes(0).Name = "name" AndAlso myLoopnode.Attributes(1).Name = "account" Then
                            If myLoopnode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) AndAlso myLoopnode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) Then
                                ' The first matching entry wins, and later duplicates for the same
                                ' user are ignored.
                                mvarRegisteredDashBoardsUserNode = myLoopnode
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next myLoopnode

            ' An unknown user gets a new entry appended at the end of the Users list. It holds
            ' upper-cased name and account values and an empty QueryDashBoards child, so later
            ' lookups in this method match it.
            If mvarRegisteredDashBoardsUserNode Is Nothing Then
                Dim myUserElement As XmlElement = mvarRegisteredDashBoardsDocument.CreateElement("User")
                myUserElement.SetAttribute("name", mvarUserName.ToUpper)
                myUserElement.SetAttribute("account", mvarAccountName.ToUpper)
                myUsersNode.AppendChild(myUserElement)

                Dim mySubElement As XmlElement = mvarRegisteredDashBoardsDocument.CreateElement("QueryDashBoards")
                myUserElement.AppendChild(mySubElement)

                mvarRegisteredDashBoardsUserNode = myUserElement

            End If

            ' The document is saved on every successful load, even when no user entry was added.
            mvarRegisteredDashBoardsDocument.Save(mvarRegisteredDashBoardsFileName)

        Catch ex As Exception

        End Try
    End Sub

    ' Create a default static report configuration for the user
    Private Sub CreateStaticReportConfigurationFile()
        Try
            ' Builds Root/Users/User/StaticReports from nothing for the current user only. Any
            ' earlier content of the target file is not merged.
            Dim mvarXMLDoc As New Orion.Core.CubePlayerXmlDocument
            Dim XmlDecl As XmlDeclaration
            Dim myXMLRoot As XmlElement
            Dim mySubElement As XmlElement
            Dim mySubElement2 As XmlElement
            Dim mySerializationString As String


            XmlDecl = mvarXMLDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

            myXMLRoot = mvarXMLDoc.CreateElement("Root")
            mvarXMLDoc.AppendChild(myXMLRoot)
            ' InsertBefore places the declaration ahead of Root, so it becomes the document's
            ' first node.
            mvarXMLDoc.InsertBefore(XmlDecl, myXMLRoot)

            mySubElement = mvarXMLDoc.CreateElement("Users")
            myXMLRoot.AppendChild(mySubElement)


            mySubElement2 = mvarXMLDoc.CreateElement("User")
            mySubElement2.SetAttribute("name", mvarUserName.ToUpper)
            mySubElement2.SetAttribute("account", mvarAccountName.ToUpper)
            mySubElement.AppendChild(mySubElement2)

            mySubElement = mvarXMLDoc.CreateElement("StaticReports")
            mySubElement2.AppendChild(mySubElement)

            ' With append set to False, the writer creates or truncates
            ' mvarRegisteredStaticReportsFileName. It is closed before the file is read back, so
            ' the read sees the flushed content.
            Dim mysw As New System.IO.StreamWriter(mvarRegisteredStaticReportsFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            mvarXMLDoc.Save(mysw)
            If Not mysw Is Nothing Then mysw.Close()


            ' The file just written is read back and sent through ReadStaticReportXML, so the
            ' document and user node fields are set exactly as for a file found on disk. The read
            ' error is not checked here.
            Dim MyError As VirtualErrorInfoBase = Nothing
            mySerializationString = XMLHelper.ReadFile(mvarRegisteredStaticReportsFileName, MyError)
            ReadStaticReportXML(mySerializationString)

        Catch ex As Exception

        End Try
    End Sub

    ' Read the static report configuration of the user
    Private Sub ReadStaticReportConfiguration()
        ' Uses the same lookup order as the dashboard file: the per-user file first, then the
        ' template beside the assembly, then a default built in code.
        Try
            Dim mvarRegisteredFileName As String = RootFolder
            mvarRegisteredFileName &= "\"
            mvarRegisteredFileName &= REGISTERED_STATIC_REPORTS_CONFIGURATION_FILENAME
            ' The field must hold the path before CreateStaticReportConfigurationFile or
            ' ReadStaticReportXML run, because both of them write to it.
            mvarRegisteredStaticReportsFileName = mvarRegisteredFileName

            If System.IO.File.Exists(mvarRegisteredStaticReportsFileName) Then

                Dim MyError As VirtualErrorInfoBase = Nothing
                Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredStaticReportsFileName, MyError)
                If MyError Is Nothing AndAlso Not myXmlData = "" Then
                    ReadStaticReportXML(myXmlData)
                End If
            Else

                Dim myFilename As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
                Dim myIndex As Integer = myFilename.LastIndexOf("///")
                If myIndex > 0 Then
                    myFilename = myFilename.Substring(myIndex + 3)
                Else
                    myIndex = myFilename.LastIndexOf("//")
                    If myIndex > 0 Then
                        myFilename = myFilename.Substring(myIndex + 2)
                    End If
                End If
                myFilename = GarroTix.Common.Files.Filenames.FolderName(myFilename)
                myFilename &= "\RegisteredStaticReports.spm-cfg"

                If System.IO.File.Exists(myFilename) Then
                    ' The copy becomes the per-user file and is then parsed like an existing one.
                    System.IO.File.Copy(myFilename, mvarRegisteredStaticReportsFileName)

                    Dim MyError As VirtualErrorInfoBase = Nothing
                    Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredStaticReportsFileName, MyError)
                    If MyError Is Nothing AndAlso Not myXmlData = "" Then
                        ReadStaticReportXML(myXmlData)
                    End If
                Else
                    ' The default is written to disk and then loaded through ReadStaticReportXML.
                    CreateStaticReportConfigurationFile()
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub

    ' Read the static report configuration of the user out of the XML string
    Private Sub ReadStaticReportXML(ByVal XMLData As String)
        Try
            ' Parsing mirrors ReadDashBoardXML: the first Root is used, its first child is taken
            ' as Users, and the first User matched by name and account wins.
            mvarRegisteredStaticReportsDocument = New Orion.Core.CubePlayerXmlDocument
            mvarRegisteredStaticReportsDocument.XmlResolver = Nothing
            mvarRegisteredStaticReportsDocument.LoadXml(XMLData)
            Dim myNodeList As XmlNodeList = mvarRegisteredStaticReportsDocument.GetElementsByTagName("Root")

            If myNodeList.Count <= 0 Then
                Return
            End If

            Dim myNode As XmlNode
            myNode = myNodeList.Item(0)
            If Not myNode.Name = "Root" Then
                Return
            End If

            If myNode.ChildNodes Is Nothing Then Return

            If myNode.ChildNodes.Count <= 0 Then Return

            Dim myUsersNode As XmlNode = myNode.ChildNodes(0)
            If myUsersNode.ChildNodes Is Nothing Then Return
            If myUsersNode.ChildNodes.Count <= 0 Then Return

            Dim myLoopnode As XmlNode
            For Each myLoopnode In myUsersNode.ChildNodes
                If myLoopnode.Name = "User" Then
                    If myLoopnode.Attributes.Count > 0 Then
                        ' Attribute position matters. A User whose attributes are written in the
                        ' order account then name never matches and gets a duplicate entry
                        ' appended.
                        If myLoopnode.Attributes(0).Name = "name" AndAlso myLoopnode.Attributes(1).Name = "account" Then
                            If myLoopnode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) AndAlso myLoopnode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) Then
                                mvarRegisteredStaticReportsUserNode = myLoopnode
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next myLoopnode

            ' The new entry gets an empty StaticReports child, the same shape
            ' CreateStaticReportConfigurationFile writes.
            If mvarRegisteredStaticReportsUserNode Is Nothing Then
                Dim myUserElement As XmlElement = mvarRegisteredStaticReportsDocument.CreateElement("User")
                myUserElement.SetAttribute("name", mvarUserName.ToUpper)
                myUserElement.SetAttribute("account", mvarAccountName.ToUpper)
                myUsersNode.AppendChild(myUserElement)

                Dim mySubElement As XmlElement = mvarRegisteredStaticReportsDocument.CreateElement("StaticReports")
                myUserElement.AppendChild(mySubElement)

                mvarRegisteredStaticReportsUserNode = myUserElement

            End If

            ' The file is rewritten on every successful parse, keeping any entry that was just
            ' added.
            mvarRegisteredStaticReportsDocument.Save(mvarRegisteredStaticReportsFileName)

        Catch ex As Exception

        End Try
    End Sub

    ' Create a default dynamic document configuration for the user
    Private Sub CreateDynamicDocumentConfigurationFile()
        Try
            ' Builds Root/Users/User/QueryDynamicDocuments for the current user and replaces
            ' whatever the target file held.
            Dim mvarXMLDoc As New Orion.Core.CubePlayerXmlDocument
            Dim XmlDecl As XmlDeclaration
            Dim myXMLRoot As XmlElement
            Dim mySubElement As XmlElement
            Dim mySubElement2 As XmlElement
            Dim mySerializationString As String


            XmlDecl = mvarXMLDoc.CreateXmlDeclaration("1.0", "UTF-16", "")

            myXMLRoot = mvarXMLDoc.CreateElement("Root")
            mvarXMLDoc.AppendChild(myXMLRoot)
            mvarXMLDoc.InsertBefore(XmlDecl, myXMLRoot)

            mySubElement = mvarXMLDoc.CreateElement("Users")
            myXMLRoot.AppendChild(mySubElement)


            mySubElement2 = mvarXMLDoc.CreateElement("User")
            mySubElement2.SetAttribute("name", mvarUserName.ToUpper)
            mySubElement2.SetAttribute("account", mvarAccountName.ToUpper)
            mySubElement.AppendChild(mySubElement2)

            mySubElement = mvarXMLDoc.CreateElement("QueryDynamicDocuments")
            mySubElement2.AppendChild(mySubElement)

            ' The writer truncates the target, and it is closed before the read-back below opens
            ' the same file.
            Dim mysw As New System.IO.StreamWriter(mvarRegisteredDynamicDocumentsFileName, False, GarroTix.Orion.Core.EncodingUtility.GetDefaultCubePlayerEncoding)
            mvarXMLDoc.Save(mysw)
            If Not mysw Is Nothing Then mysw.Close()


            Dim MyError As VirtualErrorInfoBase = Nothing
            ' Reading the saved file back sends the default through ReadDynamicDocumentXML, so its
            ' fields are set the same way as for a loaded file.
            mySerializationString = XMLHelper.ReadFile(mvarRegisteredDynamicDocumentsFileName, MyError)
            ReadDynamicDocumentXML(mySerializationString)

        Catch ex As Exception

        End Try
    End Sub

    ' Read the dynamic document configuration of the user
    Private Sub ReadDynamicDocumentConfiguration()
        Try
            Dim mvarRegisteredFileName As String = RootFolder
            mvarRegisteredFileName &= "\"
            mvarRegisteredFileName &= REGISTERED_DYNAMIC_DOCUMENTS_CONFIGURATION_FILENAME
            ' The path is stored first because every later branch reads or writes this field.
            mvarRegisteredDynamicDocumentsFileName = mvarRegisteredFileName

            If System.IO.File.Exists(mvarRegisteredDynamicDocumentsFileName) Then

                Dim MyError As VirtualErrorInfoBase = Nothing
                Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredDynamicDocumentsFileName, MyError)
                If MyError Is Nothing AndAlso Not myXmlData = "" Then
                    ReadDynamicDocumentXML(myXmlData)
                End If
            Else

                Dim myFilename As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase
                Dim myIndex As Integer = myFilename.LastIndexOf("///")
                If myIndex > 0 Then
                    myFilename = myFilename.Substring(myIndex + 3)
                Else
                    myIndex = myFilename.LastIndexOf("//")
                    If myIndex > 0 Then
                        myFilename = myFilename.Substring(myIndex + 2)
                    End If
                End If
                myFilename = GarroTix.Common.Files.Filenames.FolderName(myFilename)
                myFilename &= "\RegisteredDynamicDocuments.spm-cfg"

                If System.IO.File.Exists(myFilename) Then
                    ' The shipped template becomes the per-user file and is then parsed like an
                    ' existing one.
                    System.IO.File.Copy(myFilename, mvarRegisteredDynamicDocumentsFileName)

                    Dim MyError As VirtualErrorInfoBase = Nothing
                    Dim myXmlData As String = XMLHelper.ReadFile(mvarRegisteredDynamicDocumentsFileName, MyError)
                    If MyError Is Nothing AndAlso Not myXmlData = "" Then
                        ReadDynamicDocumentXML(myXmlData)
                    End If
                Else
                    ' Only when neither file exists is the default built and loaded.
                    CreateDynamicDocumentConfigurationFile()
                End If


            End If

        Catch ex As Exception

        End Try
    End Sub

    ' Read the dynamic document configuration of the user out of the XML string
    Private Sub ReadDynamicDocumentXML(ByVal XMLData As String)
        Try
            ' Each call starts a new document, and external resolution is disabled before loading.
            mvarRegisteredDynamicDocumentsDocument = New Orion.Core.CubePlayerXmlDocument
            mvarRegisteredDynamicDocumentsDocument.XmlResolver = Nothing
            mvarRegisteredDynamicDocumentsDocument.LoadXml(XMLData)
            Dim myNodeList As XmlNodeList = mvarRegisteredDynamicDocumentsDocument.GetElementsByTagName("Root")

            If myNodeList.Count <= 0 Then
                Return
            End If

            Dim myNode As XmlNode
            myNode = myNodeList.Item(0)
            If Not myNode.Name = "Root" Then
                Return
            End If

            If myNode.ChildNodes Is Nothing Then Return

            If myNode.ChildNodes.Count <= 0 Then Return

            ' The Users container is the first child of the first Root, whatever its name.
            Dim myUsersNode As XmlNode = myNode.ChildNodes(0)
            If myUsersNode.ChildNodes Is Nothing Then Return
            If myUsersNode.ChildNodes.Count <= 0 Then Return

            Dim myLoopnode As XmlNode
            For Each myLoopnode In myUsersNode.ChildNodes
                If myLoopnode.Name = "User" Then
                    If myLoopnode.Attributes.Count > 0 Then
                        If myLoopnode.Attributes(0).Name = "name" AndAlso myLoopnode.Attributes(1).Name = "account" Then
                            ' Both sides are upper-cased before comparing, so stored values in any
                            ' case still match the current user.
                            If myLoopnode.Attributes(0).Value.ToUpper.Equals(mvarUserName.ToUpper) AndAlso myLoopnode.Attributes(1).Value.ToUpper.Equals(mvarAccountName.ToUpper) Then
                                mvarRegisteredDynamicDocumentsUserNode = myLoopnode
                                Exit For
                            End If
                        End If
                    End If
                End If
            Next myLoopnode

            ' A missing user gets an entry with an empty QueryDynamicDocuments child, appended
            ' after the existing users.
            If mvarRegisteredDynamicDocumentsUserNode Is Nothing Then
                Dim myUserElement As XmlElement = mvarRegisteredDynamicDocumentsDocument.CreateElement("User")
                myUserElement.SetAttribute("name", mvarUserName.ToUpper)
                myUserElement.SetAttribute("account", mvarAccountName.ToUpper)
                myUsersNode.AppendChild(myUserElement)

                Dim mySubElement As XmlElement = mvarRegisteredDynamicDocumentsDocument.CreateElement("QueryDynamicDocuments")
                myUserElement.AppendChild(mySubElement)

                mvarRegisteredDynamicDocumentsUserNode = myUserElement

            End If

            ' The document is saved after each successful parse.
            mvarRegisteredDynamicDocumentsDocument.Save(mvarRegisteredDynamicDocumentsFileName)

        Catch ex As Exception

        End Try
    End Sub


#End Region

#Region " Get and Set the Style of a Tabel "

    ' Create a configuration for table styles
    Private Function GetDefaultTableSettingsInnerXML() As String

        Dim DefaultTableSetting As String
        ' The resource text is a complete XML document, because callers pass it straight to
        ' LoadXml.
        DefaultTableSetting = My.Resources.Resources.CPTableSettingsDefault

        Return DefaultTableSetting

    End Function


    ''' <summary>
    ''' A document without Root/Users is replaced by the default. Otherwise only the current
    ''' user's entry (CurrentUserNode, when it belongs to the document) is replaced by the
    ''' default's first Root/Users/User, put first, and other users' entries are kept.
    ''' </summary>
    Private Shared Sub ReplaceCurrentUserEntry(ByVal myXMLDoc As Orion.Core.CubePlayerXmlDocument, ByVal DefaultXml As String, ByVal CurrentUserNode As XmlNode)
        Dim myUsersNode As XmlNode = myXMLDoc.SelectSingleNode("Root/Users")
        If myUsersNode Is Nothing Then
            ' With no Root/Users, the whole document is replaced by the default, so any other
            ' content is dropped.
            myXMLDoc.LoadXml(DefaultXml)
        Else
            ' The default is parsed into its own document because nodes from another document must
            ' be imported before they can be inserted.
            Dim myDefaultDoc As New Orion.Core.CubePlayerXmlDocument
            myDefaultDoc.XmlResolver = Nothing
            myDefaultDoc.LoadXml(DefaultXml)
            ' The node is removed only if it belongs to this document. A node left over from a
            ' document read earlier is not detached from its own tree.
            If CurrentUserNode IsNot Nothing AndAlso CurrentUserNode.OwnerDocument Is myXMLDoc Then
                CurrentUserNode.ParentNode.RemoveChild(CurrentUserNode)
            End If
            ' ImportNode with True copies the whole User subtree. PrependChild makes it the first
            ' User, which is the node the caller then renames.
            myUsersNode.PrependChild(myXMLDoc.ImportNode(myDefaultDoc.SelectSingleNode("Root/Users/User"), True))
        End If
    End Sub

    ' Create a default table style configuration for the user
    Private Sub CreateTableStyleConfigurationFile(ByRef myXMLDoc As Orion.Core.CubePlayerXmlDocument)
        Try
            ' Used when the current user has no entry or no style. The user's entry is rebuilt
            ' from the default, and other users' entries are kept.
            Dim DefaultTableSetting As String = GetDefaultTableSettingsInnerXML()

            ' mvarRegisteredTableStylesUserNode comes from the last ReadTableStyleXML call on this
            ' document, so the old entry is removed before the default is inserted.
            ReplaceCurrentUserEntry(myXMLDoc, DefaultTableSetting, mvarRegisteredTableStylesUserNode)

            ' After the replacement, the first Root/Users/User is the copied default. Renaming it
            ' binds it to the current user, so ReadTableStyleXML's exact upper-case match finds
            ' it.
            Dim usrNode As XmlNode = myXMLDoc.SelectSingleNode("Root/Users/User")
            usrNode.Attributes("name").Value = mvarUserName.ToUpper
            usrNode.Attributes("account").Value = mvarAccountName.ToUpper

            ' Saving writes the rebuilt document to the path set in ReadTableStyleConfiguration.
            myXMLDoc.Save(mvarRegisteredTableStylesFileName)

        Catch ex As Exception

        End Try
    End Sub

    ' Load the default table style configuration for all users
    Private Sub CreateTableStyleConfigurationFileApp(ByRef myXMLDoc As Orion.Core.CubePlayerXmlDocument)
        Try
            Dim DefaultTableSetting As String = GetDefaultTableSettingsInnerXML()
            ' The default text is kept in myXMLApp and loaded into the myXMLDocApp field.
            ' ReadTableStyleConfiguration then passes that field to ReadTableStyleXMLApp.
            myXMLApp = DefaultTableSetting

            myXMLDocApp.LoadXml(myXMLApp)

            ' Renames the first User of the passed document. Any exception here is discarded after
            ' myXMLDocApp has already been loaded.
            Dim usrNode As XmlNode = myXMLDoc.SelectSingleNode("Root/Users/User")
            usrNode.Attributes("name").Value = mvarUserName.ToUpper
            usrNode.Attributes("account").Value = mvarAccountName.ToUpper

        Catch ex As Exception

        End Try
    End Sub

    ' Read the styles for tables from the configuration XML
    Private Sub ReadTableStyleConfiguration()
        ' Both documents are local. mvarXMLDoc becomes the per-user table style document through
        ' ReadTableStyleXML.
        Dim mvarXMLDoc As New Orion.Core.CubePlayerXmlDocument
        Dim mvarXMLDocApp As New Orion.Core.CubePlayerXmlDocument
        Try
            mvarXMLDoc.XmlResolver = Nothing

            Dim mvarRegisteredFileName As String = RootFolder
            mvarRegisteredFileName &= "\"
            mvarRegisteredFileName &= REGISTERED_TABLE_STYLES_CONFIGURATION_FILENAME
            ' The path must be set before CreateTableStyleConfigurationFile runs, because that
            ' method saves to this field.
            mvarRegisteredTableStylesFileName = mvarRegisteredFileName

            If System.IO.File.Exists(mvarRegisteredTableStylesFileName) Then
                ' Unlike the other configuration files, this one is parsed straight from disk
                ' instead of through XMLHelper.ReadFile.
                mvarXMLDoc.Load(mvarRegisteredTableStylesFileName)
                ' A file without an entry or a style for the current user gets that user's entry
                ' rebuilt from the default and is read again.
                If Not ReadTableStyleXML(mvarXMLDoc) Then
                    CreateTableStyleConfigurationFile(mvarXMLDoc)
                    ' The result of the second read is not checked, so the fields may still be
                    ' Nothing if the default holds no style.
                    ReadTableStyleXML(mvarXMLDoc)
                Else
                    ' The application-wide default is loaded only on this path. The template and
                    ' built-default paths leave the App fields as they were.
                    CreateTableStyleConfigurationFileApp(mvarXMLDocApp)
                    ' myXMLDocApp is the field that the previous call filled from the default
                    ' resource.
                    ReadTableStyleXMLApp(myXMLDocApp)
                End If
            Else
                Dim myFilename As String = System.Reflection.Assembly.GetExecutingAssembly().CodeBase

                Dim myIndex As Integer = myFilename.LastIndexOf("///")
                If myIndex > 0 Then
                    myFilename = myFilename.Substring(myIndex + 3)
                Else
                    myIndex = myFilename.LastIndexOf("//")
                    If myIndex > 0 Then
                        myFilename = myFilename.Substring(myIndex + 2)
                    End If
                End If
                myFilename = GarroTix.Common.Files.Filenames.FolderName(myFilename)
                myFilename &= "\RegisteredTableStyles.spm-cfg"

                If System.IO.File.Exists(myFilename) Then
                    ' The template is copied to the per-user path and loaded from there, so later
                    ' saves go to the copy.
                    System.IO.File.Copy(myFilename, mvarRegisteredTableStylesFileName)

                    mvarXMLDoc.Load(mvarRegisteredTableStylesFileName)
                    ' A shipped template without the current user gets the default entry in the
                    ' same way as an existing file.
                    If Not ReadTableStyleXML(mvarXMLDoc) Then
                        CreateTableStyleConfigurationFile(mvarXMLDoc)
                        ReadTableStyleXML(mvarXMLDoc)
                    End If

                Else
                    ' Neither file exists, so mvarXMLDoc is still empty. ReplaceCurrentUserEntry
                    ' finds no Root/Users and loads the whole default, whose first User is then
                    ' renamed to the current user and saved.
                    CreateTableStyleConfigurationFile(mvarXMLDoc)
                    ReadTableStyleXML(mvarXMLDoc)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub

    ' Read the table style configuration of the user out of the XML document
    Private Function ReadTableStyleXML(ByRef XMLData As Orion.Core.CubePlayerXmlDocument) As Boolean
        ' The document field is set even when the lookup fails, so
        ' CreateTableStyleConfigurationFile and ReplaceCurrentUserEntry work on the same document.
        mvarRegisteredTableStylesDocument = XMLData

        ' Only the current user's values are upper-cased here, and stored values are matched
        ' exactly. A stored name "jdoe" does not match "JDOE", so the method returns False and the
        ' entry is rebuilt from the default.
        mvarRegisteredTableStylesUserNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]", "name", QueryBase.XPathStringLiteral(mvarUserName.ToUpper), "account", QueryBase.XPathStringLiteral(mvarAccountName.ToUpper)))

        ' A style whose name attribute is exactly "DEFAULT" is preferred.
        mvarRegisteredTableStylesNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]/QueryTableStyles/QueryTableStyle[@{4}='DEFAULT']", "name", QueryBase.XPathStringLiteral(mvarUserName.ToUpper), "account", QueryBase.XPathStringLiteral(mvarAccountName.ToUpper), "name"))

        If mvarRegisteredTableStylesNode Is Nothing Then
            ' Without a DEFAULT style, the first QueryTableStyle is used (XPath positions start at
            ' 1).
            mvarRegisteredTableStylesNode = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}={1} and @{2}={3}]/QueryTableStyles/QueryTableStyle[1]", "name", QueryBase.XPathStringLiteral(mvarUserName.ToUpper), "account", QueryBase.XPathStringLiteral(mvarAccountName.ToUpper)))
        End If

        ' Or evaluates both sides. The result is False when either the user entry or the style
        ' node is missing.
        If mvarRegisteredTableStylesUserNode Is Nothing Or mvarRegisteredTableStylesNode Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ' Read the application-wide table style configuration out of the XML document
    Private Function ReadTableStyleXMLApp(ByRef XMLData As Orion.Core.CubePlayerXmlDocument) As Boolean
        ' Follows the same rules as ReadTableStyleXML, but looks up the User entry by fixed
        ' attribute values instead of the current user's.
        mvarRegisteredTableStylesDocumentApp = XMLData

        mvarRegisteredTableStylesUserNodeApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']", "name", "", "account", ""))

        ' As in ReadTableStyleXML, the style named "DEFAULT" is preferred and the first style is
        ' the fallback.
        mvarRegisteredTableStylesNodeApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']/QueryTableStyles/QueryTableStyle[@{4}='DEFAULT']", "name", "", "account", "", "name"))

        If mvarRegisteredTableStylesNodeApp Is Nothing Then
            mvarRegisteredTableStylesNodeApp = XMLData.SelectSingleNode(String.Format("Root/Users/User[@{0}='{1}' and @{2}='{3}']/QueryTableStyles/QueryTableStyle[1]", "name", "", "account", ""))
        End If

        If mvarRegisteredTableStylesUserNodeApp Is Nothing Or mvarRegisteredTableStylesNodeApp Is Nothing Then
            Return False
        Else
            Return True
        End If

    End Function

    ' Unregister a table style
    Public Function UnRegisterTableStyle(ByRef MyQueryTableSetting As QueryTableSetting) As Boolean
        Try
            ' Styles named DEFAULT or CUBEPLAYER, in any case, cannot be removed.
            If MyQueryTableSetting.ItemName.ToUpper.Equals("DEFAULT") Then Return False
            If MyQueryTableSetting.ItemName.ToUpper.Equals("CUBEPLAYER") Then Return False
            If MyQueryTableSetting.ItemRoot Is Nothing Then Return False

            ' Only a direct child of mvarRegisteredTableStylesNode can be removed. For any other
            ' node RemoveChild throws, the Catch discards it and False is returned.
            mvarRegisteredTableStylesNode.RemoveChild(MyQueryTableSetting.ItemRoot)

            ' The file is saved before the collection is updated. If saving throws, the node is
            ' already gone from the document but the setting stays in TableStyles.
            mvarRegisteredTableStylesDocument.Save(mvarRegisteredTableStylesFileName)

            TableStyles.Remove(MyQueryTableSetting)

            Return True

        Catch ex As Exception

        End Try
        Return False
    End Function

    ' Register a new table style
    ' Method: Name of the Style to be registered
    ' Returns: The object that contains a connection to the new style element of the configuration.
    Public Function RegisterTableStyle(ByVal MyItemName As String) As QueryTableSetting
        Try

            ' Registering requires a completed ReadTableStyleXML that found both the user entry
            ' and a style node, plus at least one loaded style.
            If TableStyles Is Nothing Then Return Nothing
            If TableStyles.Count < 1 Then Return Nothing
            If mvarRegisteredTableStylesUserNode Is Nothing Then Return Nothing
            If mvarRegisteredTableStylesNode Is Nothing Then Return Nothing

            ' The new QueryTableStyle becomes a child of mvarRegisteredTableStylesNode, which is
            ' the DEFAULT or first style element. The name is not checked, so repeating a name
            ' adds another element.
            Dim myElement As XmlElement = mvarRegisteredTableStylesDocument.CreateElement("QueryTableStyle")
            myElement.SetAttribute("name", MyItemName)
            mvarRegisteredTableStylesNode.AppendChild(myElement)

            ' The new element is saved to the file before it is wrapped. An element rejected below
            ' stays in the saved file.
            mvarRegisteredTableStylesDocument.Save(mvarRegisteredTableStylesFileName)

            Dim mySetting As New QueryTableSetting(mvarRegisteredTableStylesDocument, myElement, mvarRegisteredTableStylesFileName)

            ' Only a setting that reports IsValidDocument is added to mvarTableStyles and
            ' returned. Otherwise the caller gets Nothing.
            If mySetting.IsValidDocument Then
                mvarTableStyles.Add(mySetting)
                Return mySetting
            Else
                Return Nothing
            End If

        Catch ex As Exception

        End Try
        Return Nothing
    End Function

#End Region


End Class
