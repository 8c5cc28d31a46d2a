' Keeps the user's local repository folders on disk and their list in the XML configuration
' document in step, and picks the default graph color schema. AddLocalRepository and
' InitailiseWorkingDirectories first create the repository folder tree, and can write a starter
' control-panel file through CreateStartPageConfigurationFile. They then add the folder to
' mvarLocalRepositories; UnregisterLocalRepository removes one. After changing the in-memory list,
' these three methods rebuild the LocalRepositories element from it, one CDATA-bearing child per
' valid entry, and save mvarConfigurationDocument to mvarConfigurationFileName, so the list is the
' source and the XML is rewritten from it. SetDefaultGraphColorSchema reconciles the configured
' default schema name with the solution client's schemas, and GetInnerXML returns the stored
' markup of one named schema.
Imports System.IO
Imports System.Xml
Imports GarroTix.CubePlayer.Viewer
Imports GarroTix.Utility
Imports GarroTix.Orion
Imports GarroTix.Orion.Core
Imports GarroTix.WinForms
Imports GarroTix.Connectors.MSOlap80.AdomdInterop.Solutions
Imports GarroTix.Common.Licensing
Imports SP_FORMDESIGN = GarroTix.CP3.Expressions.sp_formDesign
Imports GarroTix.ReportViewer

Namespace GarroTix.CubePlayer.Viewer
    Partial Public Class CPConfiguration

        ''' <summary>
        ''' Name of the configuration element that holds one child per registered local repository;
        ''' AddLocalRepository and InitailiseWorkingDirectories create it under
        ''' mvarConfigurationRootNode on first registration.
        ''' </summary>
        Const CP_LOCAL_REPOSITORIES As String = "LocalRepositories"
        ''' <summary>
        ''' Name of the control panel subfolder, passed to CreateSubdirectory for new locations,
        ''' while the existing-location branches below spell "\ControlPanel" literally, so renaming
        ''' this constant alone would make the two paths differ.
        ''' </summary>
        Const CP_CONTROL_PANEL As String = "ControlPanel"

        ''' <summary>
        ''' Removes the repository whose DisplayLocation matches the argument ignoring case,
        ''' rewrites the LocalRepositories element from what remains and saves the file. Returns
        ''' False when the list is missing or empty, when no match exists or when any step throws,
        ''' and True only after the save succeeds. Matching is by location only, so a different
        ''' LocalRepository object for "c:\repo" removes a stored "C:\Repo".
        ''' </summary>
        Friend Function UnregisterLocalRepository(ByRef MyLocalRepository As LocalRepository) As Boolean
            Try
                If LocalRepositories Is Nothing Then Return False
                If mvarLocalRepositories.Count <= 0 Then Return False
                Dim vFound As Boolean = False
                Dim i As Integer
                ' The loop index keeps its value after Exit For, so on a match i still points at
                ' the matching entry and is used for the removal below; with duplicate locations
                ' the first one wins.
                For i = 0 To mvarLocalRepositories.Count - 1
                    If mvarLocalRepositories(i).DisplayLocation.ToUpper.Equals(MyLocalRepository.DisplayLocation.ToUpper) Then
                        vFound = True
                        Exit For
                    End If
                Next
                If Not vFound Then Return False
                ' The entry found at index i is passed to Remove, so the removal is by that
                ' object.
                mvarLocalRepositories.Remove(mvarLocalRepositories(i))

                ' All existing children are dropped so the element can be rebuilt from the
                ' in-memory list; when the last repository was removed the element stays empty and
                ' the file is still saved with no repositories.
                If Not mvarItemLocalRepositories Is Nothing Then mvarItemLocalRepositories.RemoveAll()
                If mvarLocalRepositories.Count > 0 Then

                    Dim vItemLocalRepository As XmlElement
                    Dim vLocationText As XmlCDataSection
                    For i = 0 To mvarLocalRepositories.Count - 1
                        ' Entries whose IsValid is False stay in the list but are not written, so
                        ' they will be absent from the saved file.
                        If mvarLocalRepositories(i).IsValid Then
                            vItemLocalRepository = mvarConfigurationDocument.CreateElement(CP_LOCAL_REPOSITORY)
                            mvarItemLocalRepositories.AppendChild(vItemLocalRepository)

                            ' The location goes into a CDATA section, so characters such as & or <
                            ' in a path need no escaping.
                            vLocationText = mvarConfigurationDocument.CreateCDataSection(mvarLocalRepositories(i).DisplayLocation)
                            vItemLocalRepository.AppendChild(vLocationText)

                        End If
                    Next
                End If

                ' Save writes the whole configuration document, not only this element, so any
                ' other pending change to mvarConfigurationDocument is written too.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)

                Return True

            Catch ex As Exception
            End Try

            ' Reached only when an exception was swallowed above; by then the entry may already be
            ' gone from the in-memory list even though the file was not saved.
            Return False
        End Function
        ''' <summary>
        ''' Writes a starter control-panel file for the current user: a Root with one User carrying
        ''' mvarUserName and mvarAccountName, empty Header and Body CDATA sections, Connections and
        ''' Workspaces blocks, and five ReportGroup blocks. Any exception is swallowed, and the
        ''' ControlPanel property is set only when the file exists afterwards.
        ''' </summary>
        Private Sub CreateStartPageConfigurationFile(ByVal MyFileName As String)
            Try
                Dim vCP3Document As New CubePlayerXmlDocument
                Dim vXMLDecleration As XmlDeclaration = vCP3Document.CreateXmlDeclaration("1.0", "UTF-16", "")
                Dim vRoot As XmlElement = vCP3Document.CreateElement("Root")
                vCP3Document.AppendChild(vRoot)
                ' The declaration is inserted before the root after the root is appended, so it
                ' becomes the document's first node.
                vCP3Document.InsertBefore(vXMLDecleration, vRoot)

                Dim vItemUsers As XmlElement = vCP3Document.CreateElement("Users")
                vRoot.AppendChild(vItemUsers)

                Dim vItemUser As XmlElement = vCP3Document.CreateElement("User")
                ' Both attributes are read from fields, so the user name and account must be set
                ' before this runs.
                vItemUser.SetAttribute("name", mvarUserName)
                vItemUser.SetAttribute("account", mvarAccountName)
                vItemUsers.AppendChild(vItemUser)

                Dim vItemName As XmlElement = vCP3Document.CreateElement("Header")
                vItemUser.AppendChild(vItemName)

                Dim vClientTitleData As XmlCDataSection = vCP3Document.CreateCDataSection("")
                vItemName.AppendChild(vClientTitleData)

                Dim vItemBody As XmlElement = vCP3Document.CreateElement("Body")
                vItemUser.AppendChild(vItemBody)
                Dim vPageBodyData As XmlCDataSection = vCP3Document.CreateCDataSection("")
                vItemBody.AppendChild(vPageBodyData)

                ''''''''''''''''''''''''''''
                ' add connections
                '''''''''''''''''''''''''

                Dim vItemConnections As XmlElement = vCP3Document.CreateElement("Connections")
                ' Connections and Workspaces share one shape: a DisplayName holding a fixed CDATA
                ' title and a Property holding an empty CDATA section.
                vItemUser.AppendChild(vItemConnections)

                Dim vItemDisplayName As XmlElement = vCP3Document.CreateElement("DisplayName")
                vItemConnections.AppendChild(vItemDisplayName)
                Dim vConnectionsTitleData As XmlCDataSection = vCP3Document.CreateCDataSection("Connections")
                vItemDisplayName.AppendChild(vConnectionsTitleData)

                Dim vItemProperty As XmlElement = vCP3Document.CreateElement("Property")
                vItemConnections.AppendChild(vItemProperty)
                Dim vConnectionsPropertyData As XmlCDataSection = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vConnectionsPropertyData)

                '''''''''''''''''''''''''''''''''''''''''''
                'add workspaces
                ''''''''''''''''''''''''''''''''''''''''''''

                Dim vItemWorkspaces As XmlElement = vCP3Document.CreateElement("Workspaces")
                vItemUser.AppendChild(vItemWorkspaces)

                ' The DisplayName and Property variables are reused, but each CreateElement makes
                ' a fresh node, so the Connections children appended earlier are unaffected.
                vItemDisplayName = vCP3Document.CreateElement("DisplayName")
                vItemWorkspaces.AppendChild(vItemDisplayName)
                Dim vWorkspacesTitleData As XmlCDataSection = vCP3Document.CreateCDataSection("Workspaces")
                vItemDisplayName.AppendChild(vWorkspacesTitleData)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemWorkspaces.AppendChild(vItemProperty)
                Dim vWorkspacesPropertyData As XmlCDataSection = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vWorkspacesPropertyData)

                ''''''''''''''''''''''''''''''''''''''''''
                ' Add Static Report Documents
                '''''''''''''''''''''''''''''''''''''''''''


                Dim vItemStaticReportDocuments As XmlElement = vCP3Document.CreateElement("ReportGroups")
                ' ReportGroups gets five ReportGroup children built by the same steps; each has
                ' DisplayName text "Reports", an empty Property and an empty Reports element.
                vItemUser.AppendChild(vItemStaticReportDocuments)

                Dim vItemStaticReportDocument As XmlElement = vCP3Document.CreateElement("ReportGroup")
                vItemStaticReportDocuments.AppendChild(vItemStaticReportDocument)

                Dim vStaticReportDisplayName As XmlElement = vCP3Document.CreateElement("DisplayName")
                vItemStaticReportDocument.AppendChild(vStaticReportDisplayName)

                Dim vStaticReportDisplayText As XmlCDataSection = vCP3Document.CreateCDataSection("Reports")
                vStaticReportDisplayName.AppendChild(vStaticReportDisplayText)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemStaticReportDocument.AppendChild(vItemProperty)
                Dim vStaticReportPropertyData As XmlCDataSection = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vStaticReportPropertyData)

                Dim vItemStaticReports As XmlElement = vCP3Document.CreateElement("Reports")
                vItemStaticReportDocument.AppendChild(vItemStaticReports)

                ''''''''''''''''''''''''''''''''''''''''''
                ' Add DashBoard Documents
                '''''''''''''''''''''''''''''''''''''''''''

                vItemStaticReportDocument = vCP3Document.CreateElement("ReportGroup")
                ' The section headings name what each group is for, but the groups are built
                ' identically, so in the written file only their order tells them apart.
                vItemStaticReportDocuments.AppendChild(vItemStaticReportDocument)

                vStaticReportDisplayName = vCP3Document.CreateElement("DisplayName")
                vItemStaticReportDocument.AppendChild(vStaticReportDisplayName)

                vStaticReportDisplayText = vCP3Document.CreateCDataSection("Reports")
                vStaticReportDisplayName.AppendChild(vStaticReportDisplayText)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemStaticReportDocument.AppendChild(vItemProperty)

                vStaticReportPropertyData = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vStaticReportPropertyData)

                vItemStaticReports = vCP3Document.CreateElement("Reports")
                vItemStaticReportDocument.AppendChild(vItemStaticReports)

                ''''''''''''''''''''''''''''''''''''''''''
                ' Add Dynamic Document
                '''''''''''''''''''''''''''''''''''''''''''

                vItemStaticReportDocument = vCP3Document.CreateElement("ReportGroup")
                vItemStaticReportDocuments.AppendChild(vItemStaticReportDocument)

                vStaticReportDisplayName = vCP3Document.CreateElement("DisplayName")
                vItemStaticReportDocument.AppendChild(vStaticReportDisplayName)

                vStaticReportDisplayText = vCP3Document.CreateCDataSection("Reports")
                vStaticReportDisplayName.AppendChild(vStaticReportDisplayText)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemStaticReportDocument.AppendChild(vItemProperty)

                vStaticReportPropertyData = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vStaticReportPropertyData)

                vItemStaticReports = vCP3Document.CreateElement("Reports")
                vItemStaticReportDocument.AppendChild(vItemStaticReports)

                '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ' add editors
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                vItemStaticReportDocument = vCP3Document.CreateElement("ReportGroup")
                vItemStaticReportDocuments.AppendChild(vItemStaticReportDocument)

                vStaticReportDisplayName = vCP3Document.CreateElement("DisplayName")
                vItemStaticReportDocument.AppendChild(vStaticReportDisplayName)

                vStaticReportDisplayText = vCP3Document.CreateCDataSection("Reports")
                vStaticReportDisplayName.AppendChild(vStaticReportDisplayText)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemStaticReportDocument.AppendChild(vItemProperty)

                vStaticReportPropertyData = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vStaticReportPropertyData)

                vItemStaticReports = vCP3Document.CreateElement("Reports")
                vItemStaticReportDocument.AppendChild(vItemStaticReports)

                '''''''''''''''''''''''''''''''''''''''''''''
                ' add designers
                ''''''''''''''''''''''''''''''''''''''''''''''
                vItemStaticReportDocument = vCP3Document.CreateElement("ReportGroup")
                vItemStaticReportDocuments.AppendChild(vItemStaticReportDocument)

                vStaticReportDisplayName = vCP3Document.CreateElement("DisplayName")
                vItemStaticReportDocument.AppendChild(vStaticReportDisplayName)

                vStaticReportDisplayText = vCP3Document.CreateCDataSection("Reports")
                vStaticReportDisplayName.AppendChild(vStaticReportDisplayText)

                vItemProperty = vCP3Document.CreateElement("Property")
                vItemStaticReportDocument.AppendChild(vItemProperty)

                vStaticReportPropertyData = vCP3Document.CreateCDataSection("")
                vItemProperty.AppendChild(vStaticReportPropertyData)

                vItemStaticReports = vCP3Document.CreateElement("Reports")
                vItemStaticReportDocument.AppendChild(vItemStaticReports)

                ' The second argument False overwrites an existing file of that name instead of
                ' appending, and the writer takes its encoding from EncodingUtility.
                Dim vStreamWriter As New StreamWriter(MyFileName, False, EncodingUtility.GetDefaultCubePlayerEncoding)
                Try
                    vCP3Document.Save(vStreamWriter)
                Finally
                    ' Closing in Finally releases the file handle even if Save throws; the
                    ' exception then reaches the outer Catch and the ControlPanel property is not
                    ' set.
                    If Not vStreamWriter Is Nothing Then vStreamWriter.Close()
                End Try


                ' For root "D:\Repo" and user name "demo" this is
                ' "D:\Repo\ControlPanel\demo.controlPanel-cfg", which becomes the ControlPanel
                ' value once the file is on disk.
                If File.Exists(MyFileName) Then
                    ControlPanel = MyFileName
                End If

            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Creates the folder tree for MyLocation if needed, registers it as a local repository and
        ''' rewrites the LocalRepositories element. Returns the new LocalRepository only when one
        ''' was created here and is valid. It returns Nothing for a Nothing or empty location, when
        ''' creating folders throws, or when the location was already registered, even though the
        ''' folders were still checked in that last case.
        ''' </summary>
        Friend Function AddLocalRepository(ByVal MyLocation As String, Optional ByVal MyCreateControlPanel As Boolean = False) As LocalRepository
            ' Nothing and empty locations return before the disk or the configuration is touched.
            If MyLocation Is Nothing Then Return Nothing
            If MyLocation.Equals(String.Empty) Then Return Nothing
            Dim vLocalRepository As LocalRepository = Nothing
            Dim vDirectoryInfo As System.IO.DirectoryInfo
            Try

                Dim vNewDirectoryInfo As System.IO.DirectoryInfo

                vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation)

                ' A new location gets all seven subfolders, and the starter control panel when asked
                ' for. For an existing location, only QueryDashBoards, QueryDynamicDocuments,
                ' QueryStaticReports, Designers and ControlPanel are checked and created.
                ' QueryWorkspaces and Editors are not.
                If Not vNewDirectoryInfo.Exists Then
                    ' The root is created first so the CreateSubdirectory calls have a parent;
                    ' each call returns the new folder, and only the last one, the control panel
                    ' folder, is kept for the file path.
                    vNewDirectoryInfo.Create()
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryWorkspaces")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryDashBoards")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryDynamicDocuments")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryStaticReports")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("Editors")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("Designers")
                    vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory(CP_CONTROL_PANEL)
                    ' Errors inside CreateStartPageConfigurationFile are swallowed there, so a
                    ' failed starter file does not stop the registration below.
                    If MyCreateControlPanel Then CreateStartPageConfigurationFile(vDirectoryInfo.FullName & "\" & mvarUserName & ".controlPanel-cfg")

                Else
                    vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation & "\QueryDashBoards")
                    If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                    vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation & "\QueryDynamicDocuments")
                    If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                    vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation & "\QueryStaticReports")
                    If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                    vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation & "\Designers")
                    If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                    vNewDirectoryInfo = New System.IO.DirectoryInfo(MyLocation & "\ControlPanel")
                    ' The starter file is written only when the ControlPanel folder itself was
                    ' missing; an existing folder without a file gets none.
                    If Not vNewDirectoryInfo.Exists Then
                        vNewDirectoryInfo.Create()
                        If MyCreateControlPanel AndAlso vNewDirectoryInfo.Exists Then
                            Dim vControlPanelFilePath As String = vNewDirectoryInfo.FullName
                            vControlPanelFilePath &= "\"
                            vControlPanelFilePath &= mvarUserName
                            vControlPanelFilePath &= ".controlPanel-cfg"
                            CreateStartPageConfigurationFile(vControlPanelFilePath)
                        End If

                    End If
                End If
            Catch ex As Exception
                ' Any file-system error above, such as a bad path or denied access, returns
                ' Nothing before the repository list or the configuration file is changed.
                Return Nothing
            End Try


            Try

                ' The guard reads the LocalRepositories property, while the checks and additions
                ' below use the mvarLocalRepositories field.
                If Not LocalRepositories Is Nothing Then
                    If mvarLocalRepositories.Count > 0 Then
                        ' Lookup is by the location string through Item; when an entry is found
                        ' nothing is added and vLocalRepository stays Nothing, so the function
                        ' returns Nothing.
                        If mvarLocalRepositories.Item(MyLocation) Is Nothing Then
                            vLocalRepository = New LocalRepository(MyLocation)
                            ' An invalid repository is not added but stays in vLocalRepository,
                            ' and the IsValid check at the end still returns Nothing for it.
                            If vLocalRepository.IsValid Then mvarLocalRepositories.Add(vLocalRepository, True)
                        End If
                    Else
                        ' With an empty list there is nothing to look up, so the new location is
                        ' added directly.
                        vLocalRepository = New LocalRepository(MyLocation)
                        If vLocalRepository.IsValid Then mvarLocalRepositories.Add(vLocalRepository, True)
                    End If
                End If

                ' The element is created and attached on first use; otherwise its old children are
                ' cleared so the rebuild below does not write duplicate entries.
                If mvarItemLocalRepositories Is Nothing Then
                    mvarItemLocalRepositories = mvarConfigurationDocument.CreateElement(CP_LOCAL_REPOSITORIES)
                    mvarConfigurationRootNode.AppendChild(mvarItemLocalRepositories)
                Else
                    mvarItemLocalRepositories.RemoveAll()
                End If

                If mvarLocalRepositories.Count > 0 Then
                    Dim vItemLocalRepository As XmlElement
                    Dim vLocationText As XmlCDataSection
                    For Each vListedRepository As LocalRepository In mvarLocalRepositories
                        If vListedRepository.IsValid Then
                            vItemLocalRepository = mvarConfigurationDocument.CreateElement(CP_LOCAL_REPOSITORY)
                            mvarItemLocalRepositories.AppendChild(vItemLocalRepository)

                            vLocationText = mvarConfigurationDocument.CreateCDataSection(vListedRepository.DisplayLocation)
                            vItemLocalRepository.AppendChild(vLocationText)
                        End If
                    Next
                End If
                ' Errors in this block, including a failed save, are swallowed, so a repository
                ' already added to the list is still returned even if the file was not written.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)
            Catch ex As Exception
            End Try

            If Not vLocalRepository Is Nothing Then
                If vLocalRepository.IsValid Then
                    Return vLocalRepository
                Else
                    Return Nothing
                End If
            End If

            Return Nothing
        End Function
        ''' <summary>
        ''' Sets the working-folder fields from mvarRootFolder, creates missing folders, optionally
        ''' writes the starter control-panel file, then registers the root as a local repository and
        ''' saves the configuration. An empty root folder skips all of it. File-system errors in the
        ''' folder part are not caught here and reach the caller, while errors in the registration
        ''' part end the sub silently.
        ''' </summary>
        Friend Sub InitailiseWorkingDirectories(Optional ByVal MyCreateControlPanel As Boolean = False)

            Dim vDirectoryInfo As System.IO.DirectoryInfo
            If mvarRootFolder.Equals(String.Empty) Then Exit Sub
            ' All eight fields are first set by plain concatenation, e.g. root "C:\CP" gives
            ' "C:\CP\QueryWorkspaces"; the new-root branch below replaces six of them with
            ' FullName.
            mvarWorkspaceDirectory = mvarRootFolder & "\QueryWorkspaces"
            mvarDashBoardDirectory = mvarRootFolder & "\QueryDashBoards"
            mvarDynamicDocumentDirectory = mvarRootFolder & "\QueryDynamicDocuments"
            mvarStaticReportDirectory = mvarRootFolder & "\QueryStaticReports"
            mvarEditorsDirectory = mvarRootFolder & "\Editors"
            mvarDesignersDirectory = mvarRootFolder & "\Designers"
            mvarABCAnalysisDirectory = mvarRootFolder & "\ABCAnalysis"
            mvarControlPanelDirectory = mvarRootFolder & "\ControlPanel"

            Dim vNewDirectoryInfo As New System.IO.DirectoryInfo(mvarRootFolder)

            ' Neither branch creates the QueryWorkspaces or Editors folders, so
            ' mvarWorkspaceDirectory and mvarEditorsDirectory hold their concatenated paths
            ' whether or not those folders exist.
            If Not vNewDirectoryInfo.Exists Then
                vNewDirectoryInfo.Create()
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryDashBoards")
                ' FullName is the absolute path, so for a relative root such as "CP" the fields
                ' set in this branch are rooted at the process's current directory, unlike the
                ' concatenated ones.
                mvarDashBoardDirectory = vDirectoryInfo.FullName
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryDynamicDocuments")
                mvarDynamicDocumentDirectory = vDirectoryInfo.FullName
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("QueryStaticReports")
                mvarStaticReportDirectory = vDirectoryInfo.FullName
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("Designers")
                mvarDesignersDirectory = vDirectoryInfo.FullName
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory("ABCAnalysis")
                mvarABCAnalysisDirectory = vDirectoryInfo.FullName
                vDirectoryInfo = vNewDirectoryInfo.CreateSubdirectory(CP_CONTROL_PANEL)
                mvarControlPanelDirectory = vDirectoryInfo.FullName
                If MyCreateControlPanel Then

                    Try
                        ' Exit Try skips the file when the control panel folder is not there, and
                        ' the Try keeps any error in this step from stopping the registration
                        ' below.
                        If Not System.IO.Directory.Exists(mvarControlPanelDirectory) Then Exit Try

                        Dim vControlPanelFilePath As String = mvarControlPanelDirectory
                        vControlPanelFilePath &= "\"
                        vControlPanelFilePath &= mvarUserName
                        vControlPanelFilePath &= ".controlPanel-cfg"
                        CreateStartPageConfigurationFile(vControlPanelFilePath)
                    Catch ex As Exception
                    End Try
                End If
            Else
                ' An existing root only gets its missing subfolders created; the starter file is
                ' written only when the ControlPanel folder itself had to be created.
                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarDashBoardDirectory)
                If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarDynamicDocumentDirectory)
                If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarStaticReportDirectory)
                If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarDesignersDirectory)
                If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarABCAnalysisDirectory)
                If Not vNewDirectoryInfo.Exists Then vNewDirectoryInfo.Create()

                vNewDirectoryInfo = New System.IO.DirectoryInfo(mvarControlPanelDirectory)
                If Not vNewDirectoryInfo.Exists Then
                    vNewDirectoryInfo.Create()
                    If MyCreateControlPanel AndAlso vNewDirectoryInfo.Exists Then
                        Dim vControlPanelFilePath As String = vNewDirectoryInfo.FullName
                        vControlPanelFilePath &= "\"
                        vControlPanelFilePath &= mvarUserName
                        vControlPanelFilePath &= ".controlPanel-cfg"
                        CreateStartPageConfigurationFile(vControlPanelFilePath)
                    End If
                End If
            End If

            Try
                If Not LocalRepositories Is Nothing Then
                    If mvarLocalRepositories.Count > 0 Then
                        ' The root is registered only if Item finds no entry under the same
                        ' string, so a second call for the same root adds nothing.
                        If mvarLocalRepositories.Item(mvarRootFolder) Is Nothing Then
                            Dim vNewLocalRepository As New LocalRepository(mvarRootFolder)
                            If vNewLocalRepository.IsValid Then
                                mvarLocalRepositories.Add(vNewLocalRepository, True)
                            End If
                        End If
                    Else
                        Dim vNewLocalRepository As New LocalRepository(mvarRootFolder)
                        If vNewLocalRepository.IsValid Then
                            mvarLocalRepositories.Add(vNewLocalRepository, True)
                        End If
                    End If
                End If

                If mvarItemLocalRepositories Is Nothing Then
                    mvarItemLocalRepositories = mvarConfigurationDocument.CreateElement(CP_LOCAL_REPOSITORIES)
                    mvarConfigurationRootNode.AppendChild(mvarItemLocalRepositories)
                Else
                    ' Clearing before the rebuild keeps the element to exactly one child per valid
                    ' list entry after repeated calls.
                    mvarItemLocalRepositories.RemoveAll()
                End If

                If mvarLocalRepositories.Count > 0 Then
                    Dim vLocalRepository As LocalRepository
                    Dim vItemLocalRepository As XmlElement
                    Dim vLocationText As XmlCDataSection
                    For Each vLocalRepository In mvarLocalRepositories
                        If vLocalRepository.IsValid Then
                            vItemLocalRepository = mvarConfigurationDocument.CreateElement(CP_LOCAL_REPOSITORY)
                            mvarItemLocalRepositories.AppendChild(vItemLocalRepository)


                            vLocationText = mvarConfigurationDocument.CreateCDataSection(vLocalRepository.DisplayLocation)
                            vItemLocalRepository.AppendChild(vLocationText)
                        End If
                    Next
                End If
                ' Saves the whole configuration document after the LocalRepositories element has
                ' been rebuilt from the in-memory list.
                mvarConfigurationDocument.Save(mvarConfigurationFileName)

            Catch ex As Exception
                Exit Sub
            End Try

        End Sub
        ''' <summary>
        ''' Makes GraphDefaultColorSchemaName and the IsDefault flags on the solution client's
        ''' schemas agree. When a schema with that name exists, ignoring case, every flag is cleared
        ''' and the first match is flagged. When none exists, the name is replaced by the solution
        ''' client's default schema name and the flags are left as they are. E.g. name "blue" with
        ''' schemas "Red" and "Blue" leaves only "Blue" flagged.
        ''' </summary>
        Friend Sub SetDefaultGraphColorSchema()
            Dim vFound As Boolean
            Dim vQueryGraphColorSchemas As QueryGraphColorSchemas = QueryGraphColorSchemas
            ' A missing or empty schema collection leaves vFound False, so the fallback branch
            ' below runs.
            If Not FormMain.MainForm.SolutionClient.QueryGraphColorSchemas Is Nothing Then
                If FormMain.MainForm.SolutionClient.QueryGraphColorSchemas.Count > 0 Then
                    Dim vColorSchema As QueryGraphColorSchema
                    For Each vColorSchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                        If vColorSchema.ItemName.ToUpper.Equals(Me.GraphDefaultColorSchemaName.ToUpper) Then
                            vFound = True
                            Exit For
                        End If
                    Next
                End If
            End If

            If Not vFound Then
                If Not FormMain.MainForm.SolutionClient.DefaultQueryGraphColorSchema Is Nothing Then
                    ' If the solution client has no default schema either, the configured name is
                    ' kept unchanged.
                    Me.GraphDefaultColorSchemaName = FormMain.MainForm.SolutionClient.DefaultQueryGraphColorSchema.ItemName
                End If
            Else
                ' All flags are cleared first so that at most one schema is flagged after the next
                ' loop.
                For Each vColorSchema As QueryGraphColorSchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    vColorSchema.IsDefault = False
                Next
                ' Exit For stops at the first match, so of two schemas whose names differ only in
                ' case, only the earlier one is flagged.
                For Each vColorSchema As QueryGraphColorSchema In FormMain.MainForm.SolutionClient.QueryGraphColorSchemas
                    If vColorSchema.ItemName.ToUpper.Equals(Me.GraphDefaultColorSchemaName.ToUpper) Then
                        vColorSchema.IsDefault = True
                        Exit For
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Searches the stored graph color schema element for the entry whose ItemName matches
        ''' MySchema.ItemName ignoring case. It returns that entry's inner XML, its child markup
        ''' without the entry's own tag. The result is "" for an empty name, when the container is
        ''' missing or has no children, when nothing matches, or on any exception.
        ''' </summary>
        Friend Function GetInnerXML(ByVal MySchema As QueryGraphColorSchema) As String
            Try
                Dim vReturn As String = ""

                If MySchema.ItemName.Equals(String.Empty) Then
                    Return vReturn
                End If
                ' When the container element does not exist yet it is created and attached to the
                ' root node as a side effect, but the document is not saved here.
                If mvarGraphColorSchemas Is Nothing Then
                    mvarGraphColorSchemas = mvarConfigurationDocument.CreateElement(CP_GRAPH_SCHEMAS)
                    mvarConfigurationRootNode.AppendChild(mvarGraphColorSchemas)
                    Return vReturn

                ElseIf mvarGraphColorSchemas.ChildNodes Is Nothing Then
                    Return vReturn
                ElseIf mvarGraphColorSchemas.ChildNodes.Count <= 0 Then
                    Return vReturn
                End If

                Dim vItemGraphColorSchema As XmlNode = Nothing


                Dim vFound As Boolean = False
                ' Iterating the container enumerates its child nodes; only those whose name equals
                ' CP_GRAPH_SCHEMA are examined.
                For Each vItemGraphColorSchema In mvarGraphColorSchemas
                    If vItemGraphColorSchema.Name = CP_GRAPH_SCHEMA Then
                        If Not vItemGraphColorSchema.ChildNodes Is Nothing Then
                            If vItemGraphColorSchema.ChildNodes.Count > 0 Then
                                Dim vItemSchema As XmlNode
                                Dim vCDataSection As XmlCDataSection
                                For Each vItemSchema In vItemGraphColorSchema.ChildNodes
                                    If vItemSchema.Name = "ItemName" Then
                                        Dim vItemSchemaName As String = ""
                                        Try
                                            If vItemSchema.ChildNodes Is Nothing Then Exit Try
                                            If vItemSchema.ChildNodes.Count <= 0 Then Exit Try
                                            ' The name is read only when the ItemName node's first
                                            ' child is a CDATA section with non-empty text; an
                                            ' ItemName stored as plain text counts as having no
                                            ' name and never matches.
                                            If vItemSchema.ChildNodes(0).GetType Is GetType(XmlCDataSection) Then
                                                vCDataSection = vItemSchema.ChildNodes(0)
                                                If Not vCDataSection.Value.Equals(String.Empty) Then
                                                    vItemSchemaName = vCDataSection.Value
                                                End If
                                            End If
                                        Catch ex As Exception
                                        End Try
                                        ' An ItemName node that failed to read, with the error
                                        ' swallowed by the inner Catch, leaves vItemSchemaName
                                        ' empty, and the search moves on.
                                        If Not vItemSchemaName = "" Then
                                            If MySchema.ItemName.ToUpper.Equals(vItemSchemaName.ToUpper) Then
                                                vFound = True
                                                ' This Exit For leaves only the loop over the
                                                ' entry's children; the vFound check after it leaves
                                                ' the outer loop with vItemGraphColorSchema still on
                                                ' the matching entry.
                                                Exit For
                                            End If
                                        End If
                                    End If
                                Next
                            End If
                        End If
                        If vFound Then
                            Exit For
                        End If
                    End If
                Next

                ' After a For Each that runs to its end, vItemGraphColorSchema still holds the
                ' last child visited, so without this check a name that matched nothing would
                ' return the last entry's markup.
                If Not vFound Then
                    Return vReturn
                End If

                If vItemGraphColorSchema Is Nothing Then
                    Return vReturn
                End If

                ' The result is the matching entry's children serialised as markup, including the
                ' ItemName child that matched.
                Return vItemGraphColorSchema.InnerXml
            Catch ex As Exception
            End Try
            ' Reached only when an exception was caught above.
            Return ""
        End Function
    End Class
End Namespace
